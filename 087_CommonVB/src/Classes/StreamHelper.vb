' Helpers that turn a stream into a byte array or write it to a file, both by copying with
' Stream.CopyTo.
Imports System.IO

Namespace Classes

    Public Class StreamHelper

#Region "Methods"

        Public Shared Function CreateByteArrayFromStream(pStream As Stream) As Byte()
            ' A MemoryStream yields its full contents whatever its Position. Other streams are
            ' copied only from their current position onward.
            If TypeOf (pStream) Is MemoryStream Then
                Return CType(pStream, MemoryStream).ToArray()
            End If

            Using ms As New MemoryStream
                pStream.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Function

        Public Shared Sub WriteStreamToFile(pStream As Stream, pstrFilePath As String)
            Using fs = File.Create(pstrFilePath)
                ' Rewinding first means the stream must be seekable. File.Create overwrites any
                ' existing file.
                pStream.Seek(0, SeekOrigin.Begin)
                pStream.CopyTo(fs)
            End Using
        End Sub

#End Region

    End Class

End Namespace
