/*
 * Carries the outcome of a DokuMan call (result code, app name, message and optional details) and
 * can show it in a WPF message box; the generic subclass adds a typed payload. ShowMsg does
 * nothing when Message is empty, so OK results built without a message show no dialog.
 */
using System.Windows;

namespace CodexPdfEditor.DokuMan
{
    public class DokuManServiceResult
    {    
        public string AppName { get; set;}
        public string Details { get; set; }
        public string Message { get; set; }
        public ResultCode Result { get; set; }

        public enum ResultCode
        {
            OK,
            Cancel,             // Benutzer will Aktion abbrechen
            Error               // Serverseitiger Fehler
        }

        public DokuManServiceResult( ResultCode result, string appName) 
		{
			this.Result = result;
			this.AppName = appName;
        }

        public void ShowMsg()
		{
			if (string.IsNullOrEmpty(this.Message))
			{
				return;
			}

			// Cancel is shown like OK, as an information box captioned Hinweis; only Error gets
			// the error icon.
			var img = this.Result == ResultCode.Error ? MessageBoxImage.Error : MessageBoxImage.Information;

			string caption	= "";

			// E.g. AppName "Editor" with Error gives the caption "Editor - Fehlermeldung"; an
			// empty AppName leaves just "Fehlermeldung".
			if (!string.IsNullOrEmpty(this.AppName))
			{
				caption += this.AppName + " - ";
			}

			if (this.Result == ResultCode.Error)
			{
				caption += "Fehlermeldung";
            }
			else
            {
				caption += "Hinweis";
            }

			string details = this.Message;

			if (!string.IsNullOrEmpty(this.Details))
			{
				details += "\n\nDetails:\n" + this.Details;
            }
			
			MessageBox.Show(details, caption, MessageBoxButton.OK, img);
        }
    }

    public class DokuManServiceResult<TPayLoad> : DokuManServiceResult
    {
        public TPayLoad PayLoad { get; set; }

        public DokuManServiceResult(ResultCode result, string appName)
            : base(result, appName)
        {            
        }
    }
}
