using System;

namespace Brineria.Ade.Api
{
    /// <summary>
    /// Callback-Handler für URL-Navigationen
    /// </summary>
    public class AdeApiCallbackHandlerUrlNavigation
    {
        /// <summary>
        /// Callback-Methode um die Handler der Callbackmethoden aus der Ade-Scripting-Api aufzurufen
        /// </summary>
        /// <param name="uri">Der Uri-Request</param>
        /// <returns>True, wenn die Navigation abgelehnt werden soll</returns>
        public bool Callback(Uri uri)
        {
            var preventNavigation = false;
            var callbackType = AdeApi.GetCallbackType(uri);
            switch (callbackType)
            {
                case AdeCallbackType.Export:
                    // Export and drag start pass the raw URI through; parsing its contents is left
                    // to the subscriber.
                    OnExport(new AdeApiCallbackUriEventArgs(uri));
                    preventNavigation = true;
                    break;
                case AdeCallbackType.DragStart:
                    OnDragStart(new AdeApiCallbackUriEventArgs(uri));
                    preventNavigation = true;
                    break;
                case AdeCallbackType.LocationChanged:
                    OnLocationChanged(new AdeApiCallbackLocationEventArgs(uri));
                    // Cancelled even when there is no subscriber, so a callback URI is never
                    // actually loaded.
                    preventNavigation = true;
                    break;
            }
            return preventNavigation;
        }

        /// <summary>
        /// Der Ade-Export bzw. Gaeb-Nachrichten werden angefordert
        /// </summary>
        public event EventHandler<AdeApiCallbackUriEventArgs> Export;

        /// <summary>
        /// Der Ade-Export per DragAndDrop wird angefordert
        /// </summary>
        public event EventHandler<AdeApiCallbackUriEventArgs> DragStart;

        /// <summary>
        /// Die Ade-Location wird gewechselt (schließen)
        /// </summary>
        public event EventHandler<AdeApiCallbackLocationEventArgs> LocationChanged;

        /// <summary>
        /// "Feuert" das Event für den Export
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnExport(AdeApiCallbackUriEventArgs args)
        {
            var e = Export;
            e?.Invoke(this, args);
        }

        /// <summary>
        /// "Feuert" das Event für den DragExport
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnDragStart(AdeApiCallbackUriEventArgs args)
        {
            var e = DragStart;
            e?.Invoke(this, args);
        }

        /// <summary>
        /// "Feuert" das Event für den Schließvorgang
        /// </summary>
        /// <param name="args">Die Event-Argumente</param>
        private void OnLocationChanged(AdeApiCallbackLocationEventArgs args)
        {
            var e = LocationChanged;
            e?.Invoke(this, args);
        }
    }
}
