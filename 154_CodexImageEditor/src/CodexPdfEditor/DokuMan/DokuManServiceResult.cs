/*
 * Carries the outcome of a DMS service call: a result code, an optional message and details, and
 * the application name used in titles. ShowMsg displays it in a WPF message box. The generic
 * subclass adds a typed payload that is filled on OK results.
 */
using System.Windows;

namespace CodexPdfEditor.DokuMan
{
    public class DokuManServiceResult
    {
        /// <summary>
        /// OK means the step succeeded, Cancel means it was refused without an API error, and Error
        /// means the API reported a failure.
        /// </summary>
        public enum ResultCode
        {
            OK = 0,
            Cancel = 1,
            Error = 2
        }

        public string AppName { get; set; }

        public string Details { get; set; }

        public string Message { get; set; }

        public ResultCode Result { get; set; }

        public DokuManServiceResult(ResultCode result, string appName)
        {
            Result = result;
            AppName = appName;
        }

        /// <summary>
        /// Does nothing when Message is empty, so OK results, which carry no message here, show
        /// nothing.
        /// </summary>
        public void ShowMsg()
        {
            if(string.IsNullOrEmpty(Message))
            {
                return;
            }

            // Error uses the stop icon. Cancel and OK use the information icon.
            MessageBoxImage icon = Result == ResultCode.Error ? 
                MessageBoxImage.Hand : 
                MessageBoxImage.Information;

            // Example: AppName "A" with an Error gives the title "A - Fehlermeldung". With no
            // AppName a Cancel gives just "Hinweis".
            string msgTitle = "";
            if(!string.IsNullOrEmpty(AppName))
            {
                msgTitle += AppName + " - ";
            }
            if (Result == ResultCode.Error)
            {
                msgTitle += "Fehlermeldung";
            }
            else
            {
                msgTitle += "Hinweis";
            }

            string msgBoxText = Message;
            
            if (!string.IsNullOrEmpty(Details))
            {
                msgBoxText += "\n\nDetails:\n" + Details;
            }

            MessageBox.Show(msgBoxText, msgTitle, MessageBoxButton.OK, icon);
        }
    }
    
    /// <summary>
    /// Lets a result carry a value such as a file path or checkout record. The value is set only on
    /// OK and stays default otherwise.
    /// </summary>
    public class DokuManServiceResult<TPayLoad>:DokuManServiceResult
    {
        public TPayLoad PayLoad { get; set; }

        public DokuManServiceResult(ResultCode result, string appName)
            : base(result, appName)
        {
        }
    }
}
