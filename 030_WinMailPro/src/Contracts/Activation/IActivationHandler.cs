/*
 * Contract for a startup step that first reports whether it applies and then runs asynchronously.
 */
using System.Threading.Tasks;

namespace WinMailPro.Contracts.Activation;
public interface IActivationHandler
{
    bool CanHandle();

    Task HandleAsync();
}
