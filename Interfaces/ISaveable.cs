/*
 * Contract with a single Save operation that takes no arguments and returns nothing.
 */
namespace Interfaces
{
    public interface ISaveable
    {
        void Save();
    }
}
