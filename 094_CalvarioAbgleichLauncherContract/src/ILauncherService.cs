/*
 * Declares a contract with one parameterless Start method that returns nothing to the caller.
 */
namespace Calvario.AbgleichLauncher.Contract
{
    public interface ILauncherService
    {
        void Start();
    }
}
