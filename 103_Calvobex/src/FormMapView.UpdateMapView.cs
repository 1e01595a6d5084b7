using Microsoft.Web.WebView2.Core;
using Calvobex.GoogleMap;

internal class MapWebBridge
{
    #region MEMBER VARIABLES
    private readonly StringBoolHandler _UpdateMapViewCommand;
    private readonly Map _MapForm;

    #endregion

    #region CONSTRUCTORS

    internal MapWebBridge(Map formMapInstance)
    {
        this._UpdateMapViewCommand = UpdateMapViewCallback;

        this._MapForm = formMapInstance;

        ChangeNotifier.Changed += RouteSelectionModeCallback;
    }

    #endregion

    ~MapWebBridge()
    {
        ChangeNotifier.Changed -= RouteSelectionModeCallback;
    } 
    #region CALLBACK IMPLEMENTATION

    /// <summary>
    /// Invoke Map Form's BeginInvoke, 
    /// to asynchronously execute the update callback.
    /// </summary>
    /// <param name="Html"></param>
    /// <param name="RouteSelectionModeOff"></param>
    private void RouteSelectionModeCallback(
        string Html,
        bool RouteSelectionModeOff)
    {
        var EventHandlingRequireInvoke =
            ControlHelper.InvokeRequired(this._MapForm);

        if (EventHandlingRequireInvoke)
        {
            this._MapForm.BeginInvoke(
                this._UpdateMapViewCommand,
                Html, RouteSelectionModeOff);
        }
    }

    /// <summary>
    /// Loads the given page into the map's web view
    /// and sets the overlay's visibility.
    /// </summary>
    /// <param name="Html"></param>
    /// <param name="RouteSelectionModeOff"></param>
    private void UpdateMapViewCallback(
        string Html,
        bool RouteSelectionModeOff)
    {
        if (!this._MapForm.IsLoading)
            return;

        this._MapForm.WebView.NavigateToString(Html);
        this._MapForm.OverlayState.Visible = RouteSelectionModeOff;
    } 
    #endregion
}
