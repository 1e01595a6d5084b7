/*
 * Lifecycle and layout part of the Map user control. BuildLayout creates a two-row table with a
 * hidden SearchPanel above a hidden WebView2. Initialize navigates that web view with the API key.
 * Messages posted from the page are parsed from JSON and handed to pageCallback. When the handle
 * is destroyed, Shutdown calls LoadApi, decrements a counter kept in MapUtilities, and runs its
 * remaining steps only once that counter reaches zero; Dispose releases the designer components
 * and the bridge.
 */
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using System;
using System.Windows.Forms;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl, IMapControl
    {
        internal void Initialize()
        {
            // TempFileHelper receives both the web view and the key, and the navigation happens
            // there.
            TempFileHelper.NavigateTo(webView, apiKey);
        }

        private void RaiseReady()
        {
            // Invokes the handlers subscribed through the MapNoInternet event, because that event
            // stores them in mapDisposedHandler; with no subscribers nothing is called.
            mapDisposedHandler?.Invoke(this, new EventArgs());
        }

        private void Shutdown()
        {
            LoadApi();
            MapUtilities.DecrementCounter();
            // The counter lives in MapUtilities, not in this instance, so the binding, proxy
            // restore and cache steps below run only when the count has dropped to zero.
            if (MapUtilities.Counter != 0)
                return;

            bridge.BindMap();
            ProxySettings.RestoreProxySettings();
            InitializeCache();
        }

        private void OnWebMessageReceived(object sender, CoreWebView2WebMessageReceivedEventArgs ea)
        {
            // TryGetWebMessageAsString throws when the page posted something other than a string.
            var json = ea.TryGetWebMessageAsString();
            dynamic jsonData = JsonHelper.DeserializeJson(json);

            // The parsed data is passed on as dynamic, so its members are resolved only when
            // pageCallback reads them.
            pageCallback.Invoke(jsonData);
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            // Teardown runs on handle destruction, before the base class handling.
            Shutdown();

            base.OnHandleDestroyed(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // The bridge is disposed only on an explicit Dispose call, not when disposing is
            // false.
            if (disposing)
                bridge.Dispose();

            base.Dispose(disposing);
        }

        private void BuildLayout()
        {
            this.layoutPanel = new TableLayoutPanel();
            this.hostControl = new SearchPanel();
            this.webView = new WebView2();
            // Layout is suspended and the web view is held in BeginInit while its properties are
            // set; both are resumed at the end in reverse order.
            this.layoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.webView)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.layoutPanel.ColumnCount = 1;
            this.layoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.layoutPanel.Controls.Add(this.hostControl, 0, 0);
            // Row 0 holds the search panel at its natural height, and row 1 gives the web view the
            // remaining 100 percent.
            this.layoutPanel.Controls.Add(this.webView, 0, 1);
            this.layoutPanel.Dock = DockStyle.Fill;
            this.layoutPanel.Location = new System.Drawing.Point(0, 0);
            this.layoutPanel.Margin = new Padding(5);
            this.layoutPanel.Name = "tableLayoutPanel1";
            this.layoutPanel.RowCount = 2;
            this.layoutPanel.RowStyles.Add(new RowStyle());
            this.layoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.layoutPanel.Size = new System.Drawing.Size(148, 143);
            this.layoutPanel.TabIndex = 0;
            // 
            // _circularProgressBar
            // 
            this.hostControl.Dock = DockStyle.Fill;
            this.hostControl.Location = new System.Drawing.Point(5, 5);
            this.hostControl.Margin = new Padding(5);
            this.hostControl.MinimumSize = new System.Drawing.Size(30, 25);
            this.hostControl.Name = "_circularProgressBar";
            this.hostControl.Size = new System.Drawing.Size(140, 25);
            this.hostControl.TabIndex = 1;
            // Both child controls start hidden; nothing in this file makes them visible.
            this.hostControl.Visible = false;
            // 
            // webView2
            // 
            this.webView.CreationProperties = null;
            this.webView.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webView.Dock = DockStyle.Fill;
            this.webView.Location = new System.Drawing.Point(5, 34);
            this.webView.Margin = new Padding(5);
            this.webView.Name = "webView2";
            this.webView.Size = new System.Drawing.Size(140, 103);
            this.webView.TabIndex = 2;
            this.webView.Visible = false;
            // A zoom factor of 0.8 shows the page at 80 percent of its normal size.
            this.webView.ZoomFactor = 0.8D;
            // 
            // MapBrowser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.layoutPanel);
            this.Margin = new Padding(5);
            this.Name = "MapBrowser";
            this.Size = new System.Drawing.Size(148, 143);
            this.layoutPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.webView)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
