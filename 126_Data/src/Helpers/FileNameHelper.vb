' Makes a string usable as a file name by replacing each character that the platform forbids in
' file names with a given substitute string.
Imports System.IO

Namespace Helpers
Class FileNameHelper
    Public Shared Function ReplaceInvalidFileNameChars(pstrFileName As String, pstrSubstString As String) As String

        Dim chars As List(Of Char) = Path.GetInvalidFileNameChars().ToList
        If Not String.IsNullOrEmpty(pstrFileName) Then
            chars.ForEach(Sub(c)
                              ' Each pass replaces every occurrence of one invalid char, and null
                              ' or empty input comes back unchanged; for example, "a/b" with "_"
                              ' gives "a_b" where '/' is invalid.
                              pstrFileName = pstrFileName.Replace(c, pstrSubstString)
                          End Sub)
        End If

        Return pstrFileName
    End Function
End Class
End Namespace
