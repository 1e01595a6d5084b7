using System;
using System.Collections.Generic;

namespace Dokumentenmanagement.Interfaces {
    //
    // https://docs.microsoft.com/en-us/dotnet/api/system.messageboximage?redirectedfrom=MSDN&view=netframework-4.8
    //
    public enum MsgImage {
        /// <summary>
        /// The values match System.Windows.MessageBoxImage, so they can be cast directly; several
        /// names share a value, e.g. Error, Hand and Stop are all 16.
        /// </summary>
        Asterisk = 64,
        Error = 16,
        Exclamation = 48,
        Hand = 16,
        Information = 64,
        None = 0,
        Question = 32,
        Stop = 16,
        Warning = 48
    }

    //
    // https://docs.microsoft.com/en-us/dotnet/api/system.windows.messageboxresult?view=netframework-4.8
    //
    public enum MsgResult {
        /// <summary>
        /// The values match MessageBoxResult so they can be cast directly.
        /// </summary>
        Cancel = 2,
        No = 7,
        None = 0,
        OK = 1,
        Yes = 6
    }

    // https://docs.microsoft.com/en-us/dotnet/api/system.windows.messageboxbutton
    public enum MsgButton {
        //
        // Zusammenfassung:
        //     The message box displays an OK button.
        OK = 0,
        //
        // Zusammenfassung:
        //     The message box displays OK and Cancel buttons.
        OKCancel = 1,
        //
        // Zusammenfassung:
        //     The message box displays Yes, No, and Cancel buttons.
        YesNoCancel = 3,
        //
        // Zusammenfassung:
        //     The message box displays Yes and No buttons.
        YesNo = 4
    }

    /// <summary>
    /// Abstracts message dialogs so view models can show them without WPF types.
    /// </summary>
    public interface IMsgBoxService {
        /// <summary>
        /// Shows the exception with optional extra text and returns the button the user pressed.
        /// </summary>
        MsgResult ShowErr(Exception pEx, string pstrExtraInfo = "", MsgButton penuButton = MsgButton.OK);
        MsgResult ShowMsg(string pstrMessageBoxText, string pstrCaption, MsgButton penuButton = MsgButton.OK, MsgImage penuIcon = MsgImage.None, MsgResult penuDefaultResult = MsgResult.None);
        MsgResult ShowMsg(string pstrMessageBoxText, string pstrCaption, string pstrDetails, string pstrDetailsCaption, MsgButton penuButton = MsgButton.OK, MsgImage penuIcon = MsgImage.None, MsgResult penuDefaultResult = MsgResult.None);
        /// <summary>
        /// Shows Message Dialog Window and returns selected Option
        /// </summary>
        /// <returns>Index of selected Option</returns>
        int ShowOpt(string pstrMessageBoxText, string pstrCaption, IEnumerable<string> plisOptions, int pintDefaultOption = 0, MsgImage penuIcon = MsgImage.None);
    }
}

namespace Dokumentenmanagement.Interfaces {
    /// <summary>
    /// ShowMsg in the form the view models call it: caption optional, options named buttons/image/defResult.
    /// </summary>
    public static class MsgBoxServiceExtensions {
        public static MsgResult ShowMsg(this IMsgBoxService service, string pstrMessageBoxText, string pstrCaption = "", MsgButton buttons = MsgButton.OK, MsgImage image = MsgImage.None, MsgResult defResult = MsgResult.None)
            => service.ShowMsg(pstrMessageBoxText, pstrCaption, buttons, image, defResult);
    }
}
