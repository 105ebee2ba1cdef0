/*
 * Contract for a named, described setting holding two editable character arrays plus an Apply
 * action.
 */
namespace Interfaces
{
    public interface ICharListSelectTweaker
    {
        string Name { get; }

        char[] List1 { get; set; }
        char[] List2 { get; set; }


        string Description { get; }

        void Apply();
    }
}
