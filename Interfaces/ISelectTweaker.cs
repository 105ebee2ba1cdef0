/*
 * Contract for a named, described group of boolean tweakers exposed as an array.
 */
namespace Interfaces
{
    public interface ISelectTweaker
    {
        string Name { get; }

        string Description { get; }

        IBooleanTweaker[] Values { get; } 
    }
}
