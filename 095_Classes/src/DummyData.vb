''' <summary>
''' Returns random integers from one shared generator; the upper bound is exclusive.
''' </summary>
Public Class DummyData

    Private Shared _Generator As New Random

    Public Shared Function GetRandom(pintMin As Integer, pintMax As Integer) As Integer
        Return _Generator.Next(pintMin, pintMax)
    End Function

End Class
