' Each IStream call is forwarded to the wrapped stream, and the optional out-pointers for counts
' and positions are written only when COM passes a non-zero address. The constructor rewinds the
' stream once, and later reads continue from where the previous call stopped. Locking, reverting
' and cloning throw NotSupportedException.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

''' <summary>
''' Hands a .NET stream to Office as a COM IStream (the ribbon images of customUI_LoadImage). Reading starts at the
''' beginning of the stream.
''' </summary>
Public Class COMStreamWrapper
    Implements IStream

    Private ReadOnly _Stream As Stream

    Public Sub New(pStream As Stream)
        _Stream = pStream
        ' Setting Position needs a seekable stream, so a stream that cannot seek fails here, at
        ' construction.
        _Stream.Position = 0
    End Sub

    Public Sub Read(pv() As Byte, cb As Integer, pcbRead As IntPtr) Implements IStream.Read
        Dim intRead As Integer = _Stream.Read(pv, 0, cb)
        ' Read may return fewer bytes than cb, and 0 at the end of the stream; COM receives that
        ' actual count, not cb.
        If pcbRead <> IntPtr.Zero Then Marshal.WriteInt32(pcbRead, intRead)
    End Sub

    Public Sub Write(pv() As Byte, cb As Integer, pcbWritten As IntPtr) Implements IStream.Write
        _Stream.Write(pv, 0, cb)
        If pcbWritten <> IntPtr.Zero Then Marshal.WriteInt32(pcbWritten, cb)
    End Sub

    Public Sub Seek(dlibMove As Long, dwOrigin As Integer, plibNewPosition As IntPtr) Implements IStream.Seek
        ' The COM origins STREAM_SEEK_SET, CUR and END (0, 1, 2) equal SeekOrigin.Begin, Current
        ' and End, so the cast maps them directly.
        Dim lngPosition As Long = _Stream.Seek(dlibMove, CType(dwOrigin, SeekOrigin))
        If plibNewPosition <> IntPtr.Zero Then Marshal.WriteInt64(plibNewPosition, lngPosition)
    End Sub

    Public Sub SetSize(libNewSize As Long) Implements IStream.SetSize
        _Stream.SetLength(libNewSize)
    End Sub

    Public Sub CopyTo(pstm As IStream, cb As Long, pcbRead As IntPtr, pcbWritten As IntPtr) Implements IStream.CopyTo
        ' The buffer is limited to the bytes left after the current position: with Length 1000,
        ' Position 900 and cb 4096 it holds 100 bytes.
        Dim bytBuffer(CInt(Math.Min(cb, _Stream.Length - _Stream.Position)) - 1) As Byte
        Dim intRead As Integer = _Stream.Read(bytBuffer, 0, bytBuffer.Length)
        pstm.Write(bytBuffer, intRead, IntPtr.Zero)
        If pcbRead <> IntPtr.Zero Then Marshal.WriteInt64(pcbRead, intRead)
        If pcbWritten <> IntPtr.Zero Then Marshal.WriteInt64(pcbWritten, intRead)
    End Sub

    Public Sub Stat(ByRef pstatstg As ComTypes.STATSTG, grfStatFlag As Integer) Implements IStream.Stat
        ' Type 2 is STGTY_STREAM; only the type and size are filled, and grfStatFlag is not used.
        pstatstg = New ComTypes.STATSTG With {.type = 2, .cbSize = _Stream.Length}
    End Sub

    Public Sub Commit(grfCommitFlags As Integer) Implements IStream.Commit
        _Stream.Flush()
    End Sub

    Public Sub Revert() Implements IStream.Revert
        Throw New NotSupportedException()
    End Sub

    Public Sub LockRegion(libOffset As Long, cb As Long, dwLockType As Integer) Implements IStream.LockRegion
        Throw New NotSupportedException()
    End Sub

    Public Sub UnlockRegion(libOffset As Long, cb As Long, dwLockType As Integer) Implements IStream.UnlockRegion
        Throw New NotSupportedException()
    End Sub

    Public Sub Clone(ByRef ppstm As IStream) Implements IStream.Clone
        Throw New NotSupportedException()
    End Sub

End Class
