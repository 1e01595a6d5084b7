/*
 * Connects a Map control to static connectivity, view-settings, store and status events, so the
 * map refreshes, resizes or shows status content when they fire. Store load errors and status
 * changes are mapped by status code to a Formatter string. That string is then marshalled to the
 * map through BeginInvoke, using delegates created once in the constructor. UpdateMap reloads the
 * map with the string passed to SetApiKey, while ShowHtml navigates mapView.ibw to it; both do
 * nothing unless the map reports IsLoading. The subscriptions are on static events, so Dispose
 * must run to detach the binder.
 */
using System;
using Calvobex.GoogleMap;

internal class MapEventBinder : IDisposable
{
    /// <summary>
    /// These delegates are built once, so every post hands the same instance to BeginInvoke.
    /// </summary>
    readonly StringBoolHandler updateMapHandler;

    readonly StringIntHandler loadErrorHandler;

    readonly StringBoolHandler showHtmlHandler;

    protected internal readonly Map mapView;

    protected internal readonly SerializableRecord context;

    internal MapEventBinder(Map map, SerializableRecord mapSettings)
    {
        updateMapHandler = UpdateMap;

        loadErrorHandler = HandleLoadError;

        showHtmlHandler = ShowHtml;

        mapView = map;

        context = mapSettings;

        // ConnectivityChanged and RefreshRequested share OnRefreshRequested, so either one leads
        // to InvokeRefresh.
        ConnectivityMonitorBase.ConnectivityChanged += OnRefreshRequested;

        ViewSettings.SecondaryChanged += OnResizeRequested;

        StoreEvents.RefreshRequested += OnRefreshRequested;

        StoreEvents.StatusChanged += OnLoadError;

        StatusEvents.DetailChanged += OnDetailChanged;

        StatusEvents.StatusChanged += OnStatusChanged;
    }

    ~MapEventBinder()
    {
        Dispose();
    }

    /// <summary>
    /// Unsubscribes from the static events so the binder and its map can be collected.
    /// </summary>
    public void Dispose()
    {
        ConnectivityMonitorBase.ConnectivityChanged -= OnRefreshRequested;

        ViewSettings.SecondaryChanged -= OnResizeRequested;

        StoreEvents.RefreshRequested -= OnRefreshRequested;

        StoreEvents.StatusChanged -= OnLoadError;

        StatusEvents.DetailChanged -= OnDetailChanged;

        StatusEvents.StatusChanged -= OnStatusChanged;

        // Once the handlers are detached, the finalizer has nothing left to do, so finalization is
        // skipped.
        GC.SuppressFinalize(this);
    }

    private void OnRefreshRequested(object sender, EventArgs e)
    {
        mapView.InvokeRefresh();
    }

    private void OnResizeRequested(object sender, EventArgs e)
    {
        mapView.InvokeResize();
    }

    /// <summary>
    /// Posts only when ControlHelper.hlk returns true for the map. BeginInvoke queues UpdateMap on
    /// the map's thread and returns without waiting for it.
    /// </summary>
    private void PostUpdateMap(string message, bool isError)
    {
        bool previousValue = ControlHelper.hlk(mapView);

        if (!previousValue)
            return;

        mapView.BeginInvoke(updateMapHandler, message, isError);
    }

    /// <summary>
    /// Messages that arrive after IsLoading turns false are dropped. Otherwise the API is loaded,
    /// given the message, and then initialized, in that order. The overlay ends up visible only
    /// when isError is true.
    /// </summary>
    private void UpdateMap(string message, bool isError)
    {
        bool previousValue = mapView.IsLoading;

        if (!previousValue)
            return;

        mapView.LoadApi();

        mapView.SetApiKey(message);

        mapView.Initialize();

        mapView.OverlayState.Visible = isError;
    }

    private void PostLoadError(string message, int level)
    {
        bool previousValue = ControlHelper.hlk(mapView);

        if (!previousValue)
            return;

        mapView.BeginInvoke(loadErrorHandler, message, level);
    }

    /// <summary>
    /// Runs on the map's thread after PostLoadError, with query taken from e.Message and retryCount
    /// from e.Severity. It branches on the current ActiveStore rather than the event's status.
    /// ScriptError and RequestDenied call MapUrlBuilder.cle with false and hide the overlay;
    /// ApiError passes true and shows it. For example, an ApiError event with Severity 2 calls cle
    /// with true and 2, then UpdateMap with the awaited result and true.
    /// </summary>
    async void HandleLoadError(string query, int retryCount)
    {
        string value;

        switch (StoreEvents.ActiveStore)
        {
            case StatusCode.ScriptError:
                value = await MapUrlBuilder.cle(mapView, false, query, context, retryCount);

                UpdateMap(value, false);
                break;

            case StatusCode.RequestDenied:
                value = await MapUrlBuilder.cle(mapView, false, query, context, retryCount);

                UpdateMap(value, false);
                break;

            case StatusCode.ApiError:
                value = await MapUrlBuilder.cle(mapView, true, query, context, retryCount);

                UpdateMap(value, true);
                break;

            default:
                UpdateMap(Formatter.BuildRow(context), true);
                break;
        }
    }

    /// <summary>
    /// Events whose Details differ from the map's StatusText are ignored. A true ChangeNotifier.idc
    /// overrides every status with the BuildGroup content. A status that no longer matches
    /// ActiveStore falls back to BuildRow. Only ScriptError, RequestDenied and ApiError go through
    /// PostLoadError; every other status becomes a Formatter string here.
    /// </summary>
    private void OnLoadError(object sender, LoadErrorEventArgs e)
    {
        if (e.Details != mapView.StatusText)
            return;

        if (ChangeNotifier.idc)
        {
            PostUpdateMap(Formatter.BuildGroup(ProductInfo.Profile), true);
            return;
        }

        if (e.Status != StoreEvents.ActiveStore)
        {
            PostUpdateMap(Formatter.BuildRow(context), true);
            return;
        }

        switch (e.Status)
        {
            case StatusCode.Offline:
                PostUpdateMap(Formatter.ckv(context), true);
                break;

            case StatusCode.ScriptError:
            case StatusCode.RequestDenied:
            case StatusCode.ApiError:
                PostLoadError(e.Message, e.Severity);
                break;

            case StatusCode.Unauthorized:
                PostUpdateMap(Formatter.cla(context), true);
                break;

            case StatusCode.InvalidRequest:
                PostUpdateMap(Formatter.BuildSection(context), true);
                break;

            case StatusCode.Timeout:
            case StatusCode.ConnectionTimeout:
                PostUpdateMap(Formatter.BuildCell(context), true);
                break;

            case StatusCode.QuotaExceeded:
            case StatusCode.OverQueryLimit:
                PostUpdateMap(Formatter.ckz(context), true);
                break;

            case StatusCode.NotFound:
                PostUpdateMap(Formatter.BuildBlock(context), true);
                break;

            default:
                PostUpdateMap(Formatter.BuildRow(context), true);
                break;
        }
    }

    private void PostShowHtml(string html, bool isError)
    {
        bool previousValue = ControlHelper.hlk(mapView);

        if (!previousValue)
            return;

        mapView.BeginInvoke(showHtmlHandler, html, isError);
    }

    /// <summary>
    /// Like UpdateMap, this ignores content once IsLoading is false. It navigates to the string
    /// directly instead of reloading the API.
    /// </summary>
    private void ShowHtml(string html, bool isError)
    {
        bool previousValue = mapView.IsLoading;

        if (!previousValue)
            return;

        mapView.ibw.NavigateToString(html);

        mapView.OverlayState.Visible = isError;
    }

    /// <summary>
    /// Detail changes always show the BuildFooter content with the overlay visible.
    /// </summary>
    private void OnDetailChanged(object sender, EmptyEventArgs e)
    {
        PostShowHtml(Formatter.BuildFooter(context), true);
    }

    /// <summary>
    /// Mirrors OnLoadError, but it shows content through ShowHtml and compares against
    /// StatusEvents.Source. There is no Details check and no PostLoadError path, so ScriptError,
    /// RequestDenied and ApiError fall to the default BuildRow branch. The idc case still goes
    /// through PostUpdateMap.
    /// </summary>
    private void OnStatusChanged(object sender, LoadStateEventArgs e)
    {
        if (ChangeNotifier.idc)
        {
            PostUpdateMap(Formatter.BuildGroup(ProductInfo.Profile), true);
            return;
        }

        if (e.Status != StatusEvents.Source)
        {
            PostShowHtml(Formatter.BuildRow(context), true);
            return;
        }

        switch (e.Status)
        {
            case StatusCode.Offline:
                PostShowHtml(Formatter.ckv(context), true);
                break;

            case StatusCode.Unauthorized:
                PostShowHtml(Formatter.cla(context), true);
                break;

            case StatusCode.InvalidRequest:
                PostShowHtml(Formatter.BuildSection(context), true);
                break;

            case StatusCode.Timeout:
            case StatusCode.ConnectionTimeout:
                PostShowHtml(Formatter.BuildCell(context), true);
                break;

            case StatusCode.QuotaExceeded:
            case StatusCode.OverQueryLimit:
                PostShowHtml(Formatter.ckz(context), true);
                break;

            case StatusCode.NotFound:
                PostShowHtml(Formatter.BuildBlock(context), true);
                break;

            default:
                PostShowHtml(Formatter.BuildRow(context), true);
                break;
        }
    }

    /// <summary>
    /// StatusText is the same value OnLoadError compares e.Details against.
    /// </summary>
    internal void ReleaseMap()
    {
        mapView.OverlayState.Visible = false;

        StoreEvents.ShowMessage(mapView.StatusText);
    }

    /// <summary>
    /// StatusEvents is attached to whatever ActiveStore is when this is called, and the store log
    /// is reset afterwards.
    /// </summary>
    internal void BindMap()
    {
        StatusEvents.Attach(StoreEvents.ActiveStore);

        StoreEvents.ResetLog();
    }
}
