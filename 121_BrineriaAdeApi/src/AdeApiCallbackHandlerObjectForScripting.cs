using System;
using System.Runtime.InteropServices;

namespace Brineria.Ade.Api
{
    /// <summary>
    /// COM-visible with AutoDispatch so the page script can call Callback by name through late
    /// binding.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [System.ComponentModel.Description("Erweiterung der Scripting-Funktionen für die Ade-Api")]
    [Guid("A7652432-26DA-4FEC-91AB-90E34CF34A4C")]
    public class AdeApiCallbackHandlerObjectForScripting
    {
        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="logger">Der Logger für die Callback-Aufrufe</param>
        public AdeApiCallbackHandlerObjectForScripting(AdeApiLoggerBase logger)
        {
            mLogger = logger;
        }

        /// <summary>
        /// Entgegennahme von Callback-Informationen vom Webseiteninhalt
        /// </summary>
        /// <param name="method">Callback-Methode</param>
        /// <param name="parameters">Parameter (i.d.R. JSON)</param>
        [ComVisible(true)]
#pragma warning disable IDE1006 //Namensstile
        public void Callback(string method, string parameters)
        {
            var type = AdeApi.GetCallbackType(method);
            // Logs before parsing, so a callback whose JSON fails to parse still shows up in the
            // debug log.
            mLogger.DebugFormat("Callback: {0},{1} -> {2}", method, parameters, type);
            switch (type)
            {
                case AdeCallbackType.Export:
                    OnExport(new AdeApiCallbackExportEventArgs(parameters));
                    break;
                case AdeCallbackType.DragStart:
                    // Drag start carries the same JSON shape as export, so it reuses the export
                    // event args.
                    OnDragStart(new AdeApiCallbackExportEventArgs(parameters));
                    break;
                case AdeCallbackType.LocationChanged:
                    OnLocationChanged(new AdeApiCallbackLocationEventArgs(parameters));
                    break;
            }
        }
#pragma warning restore IDE1006

        /// <summary>
        /// Event wird ausgelöst, wenn die Exportfunktion im Ade aufgerufen wird
        /// </summary>
        public event EventHandler<AdeApiCallbackExportEventArgs> Export;

        /// <summary>
        /// True, wenn Subscriber an das Exportevent vorhanden sind
        /// </summary>
        public bool HasExportEventSubcribers
        {
            get
            {
                // Lets the host check whether any handler is attached before offering the export
                // option.
                return Export != null;
            }
        }

        /// <summary>
        /// Event wird ausgelöst, wenn die Exportfunktion per DragAndDrop auf der Webseite des Ade aufgerufen wird
        /// </summary>
        public event EventHandler<AdeApiCallbackExportEventArgs> DragStart;

        /// <summary>
        /// True, wenn Subscriber an das DragStart-Event vorhanden sind
        /// </summary>
        public bool HasDragStartEventSubcribers
        {
            get
            {
                return DragStart != null;
            }
        }

        /// <summary>
        /// Event wird ausgelöst, wenn die Location/Seite im Ade gewechselt wird
        /// </summary>
        public event EventHandler<AdeApiCallbackLocationEventArgs> LocationChanged;

        /// <summary>
        /// True, wenn Subscriber an das LocationChanged-Event vorhanden sind
        /// </summary>
        public bool HasLocationChangedEventSubcribers
        {
            get
            {
                return LocationChanged != null;
            }
        }

        /// <summary>
        /// "Feuert" das Event für den Export
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnExport (AdeApiCallbackExportEventArgs args)
        {
            // Copying the delegate first keeps a handler that unsubscribes on another thread from
            // causing a null call.
            var e = Export;
            e?.Invoke(this, args);
        }

        /// <summary>
        /// "Feuert" das Event für den DragExport
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnDragStart (AdeApiCallbackExportEventArgs args)
        {
            var e = DragStart;
            e?.Invoke(this, args);
        }

        /// <summary>
        /// "Feuert" das Event für den Locationwechsel
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnLocationChanged (AdeApiCallbackLocationEventArgs args)
        {
            var e = LocationChanged;
            e?.Invoke(this, args);
        }

        /// <summary>
        /// Der Ade-Api-Logger
        /// </summary>
        private readonly AdeApiLoggerBase mLogger;
    }
}
