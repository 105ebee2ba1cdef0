/*
 * Contract for starting a run with a finish flag and zero or more message strings.
 */
namespace Interfaces
{
    public interface IParametrizedRunable
    {
        void StartRun(bool finish, params string[] messages);
    }
}
