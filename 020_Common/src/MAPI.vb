' Opens the mail program's compose window through Simple MAPI. Callers add file paths, then call
' SendMailPopupAsync, which builds the unmanaged message on a new STA thread. The worker calls
' MAPISendMail, stores the return code in Error and raises SendMailCompleted from that thread.
' Attachments stay in the list until Clear is called.
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' Simple MAPI (mapi32.dll, MAPISendMail): opens the mail program's new-mail window with the added attachments.
''' SendMailPopupAsync sends on a worker thread and raises SendMailCompleted; Error then holds the MAPI return code.
''' </summary>
Public Class MAPI

    ''' <summary>
    ''' LOGON_UI lets MAPI show a logon prompt, and DIALOG opens the message window for the user to
    ''' edit instead of sending it directly.
    ''' </summary>
    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8

    ''' <summary>
    ''' The sequential ANSI layout must match the native MapiMessage field order, so fields must not
    ''' be reordered; as a class it is passed to the call by reference.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiMessage
        Public Reserved As Integer
        Public Subject As String
        Public NoteText As String
        Public MessageType As String
        Public DateReceived As String
        Public ConversationID As String
        Public Flags As Integer
        Public Originator As IntPtr
        Public RecipCount As Integer
        Public Recips As IntPtr
        Public FileCount As Integer
        Public Files As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiFileDesc
        Public Reserved As Integer
        Public Flags As Integer
        ''' <summary>
        ''' A Position of -1 tells MAPI not to place the attachment at a spot in the body text.
        ''' </summary>
        Public Position As Integer = -1
        Public PathName As String
        Public FileName As String
        Public FileType As IntPtr
    End Class

    <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)>
    Private Shared Function MAPISendMail(sess As IntPtr, hwnd As IntPtr, message As MapiMessage, flg As Integer, rsv As Integer) As Integer
    End Function

    ''' <summary>
    ''' SendMail reads this list on the worker thread, and it is not emptied after a send.
    ''' </summary>
    Private ReadOnly _Attachments As New List(Of String)

    Public Event SendMailCompleted As EventHandler

    ''' <summary>MAPI return code of the last send (0 = success, 1 = cancelled by the user).</summary>
    Public Property [Error] As Integer

    Public Sub AddAttachment(pstrFileName As String)
        _Attachments.Add(pstrFileName)
    End Sub

    Public Sub Clear()
        _Attachments.Clear()
    End Sub

    Public Sub SendMailPopupAsync(pstrSubject As String, pstrBody As String)
        ' MAPI dialogs need an STA thread. IsBackground keeps this thread from holding the process
        ' open.
        Dim thread As New Thread(Sub() SendMail(pstrSubject, pstrBody, MAPI_LOGON_UI Or MAPI_DIALOG))
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
    End Sub

    Private Sub SendMail(pstrSubject As String, pstrBody As String, pintFlags As Integer)
        Dim size As Integer = Marshal.SizeOf(GetType(MapiFileDesc))
        ' All file descriptors lie back to back in one block, entry i at files + i * size. With no
        ' attachments the pointer stays Zero and FileCount is 0.
        Dim files As IntPtr = If(_Attachments.Count > 0, Marshal.AllocHGlobal(size * _Attachments.Count), IntPtr.Zero)
        Try
            For i As Integer = 0 To _Attachments.Count - 1
                ' Passing False skips freeing old contents, because the block was just allocated.
                Marshal.StructureToPtr(New MapiFileDesc With {.PathName = _Attachments(i), .FileName = IO.Path.GetFileName(_Attachments(i))}, files + i * size, False)
            Next
            Dim msg As New MapiMessage With {.Subject = pstrSubject, .NoteText = pstrBody, .FileCount = _Attachments.Count, .Files = files}
            Me.Error = MAPISendMail(IntPtr.Zero, IntPtr.Zero, msg, pintFlags, 0)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Me.Error = 3 ' MAPI_E_FAILURE: no MAPI mail program
        Finally
            If files <> IntPtr.Zero Then
                For i As Integer = 0 To _Attachments.Count - 1
                    ' DestroyStructure frees the ANSI strings that StructureToPtr allocated, which
                    ' must happen before the block itself is freed.
                    Marshal.DestroyStructure(files + i * size, GetType(MapiFileDesc))
                Next
                Marshal.FreeHGlobal(files)
            End If
        End Try
        ' The event is raised on the worker thread, so handlers that touch the UI must dispatch to
        ' it.
        RaiseEvent SendMailCompleted(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Codes not listed fall through to "MAPI-Fehler n", for example "MAPI-Fehler 14".
    ''' </summary>
    Public Shared Function GetErrorMessage(pintError As Integer) As String
        Select Case pintError
            Case 0 : Return "OK"
            Case 1 : Return "Abbruch durch den Benutzer"
            Case 2 : Return "Allgemeiner MAPI-Fehler"
            Case 3 : Return "Anmeldung fehlgeschlagen bzw. kein MAPI-Mailprogramm vorhanden"
            Case 5 : Return "Zu wenig Speicher"
            Case 11 : Return "Anhang nicht gefunden"
            Case 12 : Return "Anhang konnte nicht geöffnet werden"
            Case Else : Return "MAPI-Fehler " & pintError
        End Select
    End Function

End Class
