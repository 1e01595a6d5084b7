Imports System.Collections.Generic
Imports System.Linq

Namespace Interfaces
    ''' <summary>
    ''' Kommunikations-Interface zwischen einer Applikation und der Benutzeroberfläche
    ''' </summary>
    Public Interface IDialogServiceBase

        ''' <summary>
        ''' Anzeige der Exception
        ''' </summary>
        Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult

        ''' <summary>
        ''' Einfache Message-Box anzeigen
        ''' </summary>
        Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult

        ''' <summary>
        ''' Optionen-Messge-Box anzeigen
        ''' </summary>
        Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer

        ''' <summary>
        ''' This overload adds a details text with its own caption next to the main message.
        ''' </summary>
        Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult

    End Interface

#Region "Enums"

    ''' <summary>
    ''' The values match WPF MessageBoxButton, which also has no value 2, so a direct cast maps
    ''' between the two enums.
    ''' </summary>
    Public Enum MsgButton As Integer

        '
        ' Zusammenfassung:
        '     One OK button.
        OK = 0
        '
        ' Zusammenfassung:
        '     OK and Cancel buttons.
        OKCancel = 1
        '
        ' Zusammenfassung:
        '     Yes, No, and Cancel buttons.
        YesNoCancel = 3
        '
        ' Zusammenfassung:
        '     Yes and No buttons.
        YesNo = 4
    End Enum

    ''' <summary>
    ''' The values match WPF MessageBoxImage. Stop, Hand and Error all share 16, as do Exclamation
    ''' and Warning (48) and Asterisk and Information (64). Converting one of these values to a
    ''' string may return any of its names, so compare values rather than names.
    ''' </summary>
    Public Enum MsgImage As Integer

        '
        ' Zusammenfassung:
        '     No icon is displayed.
        None = 0
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a white X in a circle with
        '     a red background.
        [Stop] = 16
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a white X in a circle with
        '     a red background.
        Hand = 16

        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a white X in a circle with
        '     a red background.
        [Error] = 16
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a question mark in a circle.
        '     The question mark message icon is no longer recommended, because it does not
        '     clearly represent a specific type of message and because the phrasing of a
        '     message as a question could apply to any message type. In addition, users can
        '     confuse the message symbol question mark with Help information. Therefore,
        '     do not use this question mark message symbol in your message boxes. The system
        '     continues to support its inclusion only for backward compatibility.
        Question = 32
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of an exclamation point in a triangle
        '     with a yellow background.
        Exclamation = 48
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of an exclamation point in a triangle
        '     with a yellow background.
        Warning = 48
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a lowercase letter i in a circle.
        Asterisk = 64
        '
        ' Zusammenfassung:
        '     The message box contains a symbol consisting of a lowercase letter i in a circle.
        Information = 64
    End Enum

    ''' <summary>
    ''' The values match WPF MessageBoxResult, so a dialog result can be cast straight to this enum.
    ''' Values 3 to 5 are not used.
    ''' </summary>
    Public Enum MsgResult As Integer

        '
        ' Zusammenfassung:
        '     Nothing is returned from the dialog box. This means that the modal dialog continues
        '     running.
        None = 0
        '
        ' Zusammenfassung:
        '     The dialog box return value is OK (usually sent from a button labeled OK).
        OK = 1
        '
        ' Zusammenfassung:
        '     The dialog box return value is Cancel (usually sent from a button labeled Cancel).
        Cancel = 2

        '
        ' Zusammenfassung:
        '     The dialog box return value is Yes (usually sent from a button labeled Yes).
        Yes = 6
        '
        ' Zusammenfassung:
        '     The dialog box return value is No (usually sent from a button labeled No).
        No = 7

    End Enum
#End Region

End Namespace
