Namespace Common.VB.Interfaces
    ''' <summary>
    ''' Defaults of optional parameters are compiled into each calling assembly, so changing a
    ''' default here only takes effect once callers are rebuilt. The ShowMsg overloads differ in how
    ''' many strings come first. Two strings select the short form and four select the details form,
    ''' so a details call must pass both the details text and its caption. penuDefaultResult
    ''' defaults to MsgResult.None, which no button set returns as a choice. The penuIcon values
    ''' Error, Hand and Stop are equal, so implementations cannot tell them apart.
    ''' </summary>
    Public Interface IDialogServiceBase
        ''' <summary>
        ''' Displays just a Message with an Exception and returns the result of the operation.
        ''' </summary>
        ''' <param name="pEx">Exception </param>
        ''' <param name="pstrExtraInfo">Extra Info</param>
        ''' <param name="penuButton">Type of Button (default: OK).</param>
        ''' <returns>Result of the Msg (default: OK).</returns>
        Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult

        ''' <summary>
        ''' Displays just a Question and returns the result of questioning process.
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Message Text.</param>
        ''' <param name="pstrCaption">Message Caption.</param>
        ''' <param name="penuButton">Type of Button (default: OK).</param>
        ''' <param name="penuIcon">The image to be displayed (default: None).</param>
        ''' <param name="penuDefaultResult">Default Result of Msg (default: None).</param>
        Function ShowMsg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, Optional ByVal penuButton As MsgButton = MsgButton.OK, Optional ByVal penuIcon As MsgImage = MsgImage.None, Optional ByVal penuDefaultResult As MsgResult = MsgResult.None) As MsgResult

        ''' <summary>
        ''' Displays just a Question (with Details) and returns the result of questioning process.
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Message Text.</param>
        ''' <param name="pstrCaption">Message Caption.</param>
        ''' <param name="pstrDetails">Message Details Text.</param>
        ''' <param name="pstrDetailsCaption">Message Details Caption or Title.</param>
        ''' <param name="penuButton">Type of Button (default: OK).</param>
        ''' <param name="penuIcon">The image to be displayed (default: None).</param>
        ''' <param name="penuDefaultResult">Default Result of Msg (default: None).</param>
        Function ShowMsg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, ByVal pstrDetails As String, ByVal pstrDetailsCaption As String, Optional ByVal penuButton As MsgButton = MsgButton.OK, Optional ByVal penuIcon As MsgImage = MsgImage.None, Optional ByVal penuDefaultResult As MsgResult = MsgResult.None) As MsgResult


        ''' <summary>
        ''' Display a List of options and return the selected one.
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Message Text.</param>
        ''' <param name="pstrCaption">Message Caption.</param>
        ''' <param name="plisOptions">The List of options.</param>
        ''' <param name="pintDefaultOption">Index of Default Option.</param>
        ''' <param name="penuIcon">The image to be displayed (default: None).</param>
        Function ShowOpt(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, ByVal plisOptions As IEnumerable(Of String), ByVal pintDefaultOption As Integer, Optional ByVal penuIcon As MsgImage = MsgImage.None) As Integer

    End Interface
End Namespace
