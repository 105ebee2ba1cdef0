/*
 * Contract for a named, described item whose action runs through Launch.
 */
namespace Interfaces
{
    public interface IProgramsLauncher
    {
        string Name { get; }

        string Description { get; }

        void Launch();
    }
}
