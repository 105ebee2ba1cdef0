/*
 * Contract for a named, described setting whose value is a readable and writable string.
 */
namespace Interfaces
{
    public interface IFolderTweaker
    {
        string Name { get; }

        string Description { get; }

        string Value { get; set; }
    }
}
