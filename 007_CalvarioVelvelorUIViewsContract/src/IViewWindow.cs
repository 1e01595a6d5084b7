/*
 * Shows a view modally and returns a nullable boolean result.
 */
namespace Calvario.Velvelor.UI.Views.Contract
{
    public interface IViewWindow
    {
        bool? ShowModal();
    }
}
