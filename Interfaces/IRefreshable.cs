/*
 * Contract with a single RefreshValue operation for bringing a held value up to date.
 */
namespace Interfaces
{
    public interface IRefreshable
    {
        void RefreshValue();
    }
}
