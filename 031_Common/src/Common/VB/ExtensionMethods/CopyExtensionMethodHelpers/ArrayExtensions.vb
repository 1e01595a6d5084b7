Namespace Common.VB.ExtensionMethods.CopyExtensionMethodHelpers
  ''' <summary>
  ''' Arrays Extensions
  ''' </summary>
  ''' <remarks>06.02.2020: von CopyExtensionMethods.vb hierher verschoben</remarks>
  Friend Module ArrayExtensions

    ''' <summary>
    ''' Performs the specified action on each element of the array.
    ''' </summary>
    ''' <param name="array">The array to be processed.</param>
    ''' <param name="action">The action to be performed on each element of the array.</param>
    <Runtime.CompilerServices.Extension()>
    Friend Sub ForEach(ByVal array As Array, ByVal action As Action(Of Array, Integer()))
      ' An empty array, including one with any dimension of length 0, has no valid index. Without
      ' this check the first call would read position zero out of range.
      If array.LongLength <> 0 Then
        Dim arrayTraverse = New ArrayTraverse(array)

        ' Do...Loop While runs the action for the all-zero start position before the first Step.
        Do
          action(array, arrayTraverse.Position)
        Loop While arrayTraverse.Step()
      End If
    End Sub

  End Module


  ''' <summary>
  ''' Array Traverse-Helper
  ''' </summary>
  ''' <remarks>06.02.2020: von CopyExtensionMethods.vb hierher verschoben
  ''' </remarks>
  Friend Class ArrayTraverse
    ''' <summary>
    ''' The same Position array is changed in place on every step. An action must read it at once
    ''' and not keep the reference.
    ''' </summary>
    Public Position As Integer()
    Private maxLengths As Integer()

    Sub New(ByVal array As Array)
      maxLengths = New Integer(array.Rank - 1) {}

      For i = 0 To array.Rank - 1
        maxLengths(i) = array.GetLength(i) - 1
      Next

      Position = New Integer(array.Rank - 1) {}
    End Sub

    ''' <summary>
    ''' This counts like an odometer: dimension 0 moves fastest, and lower dimensions reset when a
    ''' higher one advances. For a 2x3 array it visits (0,0),(1,0),(0,1),(1,1),(0,2),(1,2) and then
    ''' returns False.
    ''' </summary>
    Function [Step]() As Boolean

      For i As Integer = 0 To Position.Length - 1

        If Position(i) < maxLengths(i) Then
          Position(i) += 1

          For j As Integer = 0 To i - 1
            Position(j) = 0
          Next

          Return True
        End If
      Next


      Return False

    End Function

  End Class
End Namespace
