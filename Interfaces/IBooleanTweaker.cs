/*
 * Contract for a named, described on/off setting that can be read and changed.
 */
namespace Interfaces
{
    public interface IBooleanTweaker
    {
        string Name { get; }

        string Description { get; }

        bool Value { get; set; }
    }
}
