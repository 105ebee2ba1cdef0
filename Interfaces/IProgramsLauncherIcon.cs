/*
 * Adds a System.Drawing.Icon to the named, launchable item of IProgramsLauncher.
 */
using System.Drawing;

namespace Interfaces
{
    public interface IProgramsLauncherIcon : IProgramsLauncher
    {
        Icon Icon { get; }
    }
}
