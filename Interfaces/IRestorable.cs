/*
 * Adds to IRefreshable a modified check, IsModified, and a Restore operation.
 */
namespace Interfaces
{
    public interface IRestorable: IRefreshable
    {
        bool IsModified();

        void Restore();
    }
}
