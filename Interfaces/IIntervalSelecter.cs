/*
 * Contract for a named integer setting that also exposes its minimum, maximum and step size.
 */
namespace Interfaces
{
    public interface IIntervalSelecter
    {
        string Name { get; }

        string Description { get; }

        int Value { get; set; }

        int MaxVal { get; }

        int MinVal { get; }

        int Step { get; }
    }
}
