/*
 * Hands the callback URI unchanged to subscribers of the URL-navigation handler, who parse it
 * themselves.
 */
using System;

namespace Brineria.Ade.Api
{
    public class AdeApiCallbackUriEventArgs : EventArgs
    {
        public AdeApiCallbackUriEventArgs(Uri callbackUri)
        {
            CallbackUri = callbackUri;
        }

        public Uri CallbackUri
        {
            get;
            private set;
        }
    }
}
