' Holds progress state for data binding: two message lines, a current step and a total step count.
' Each setter raises PropertyChanged through PropertyChangedBase only when the value actually
' changes. ProgressPercent is calculated on each read rather than stored, so the CurrentStep and
' StepsCount setters raise its notification as well.
Namespace Common.VB.Classes
Public Class ProgressViewModel
   Inherits PropertyChangedBase

   ''' <summary>
   ''' "CurrentStep"
   ''' </summary>
   Public Const CurrentStepPropertyName As String = "CurrentStep"

   ''' <summary>
   ''' Backing field for <see cref="CurrentStep"/>
   ''' </summary>
   Private _CurrentStep As Integer

   ''' <summary>
   ''' "ProgressMsg1"
   ''' </summary>
   Public Const ProgressMsg1PropertyName As String = "ProgressMsg1"

   ''' <summary>
   ''' Backing field for <see cref="ProgressMsg1"/>
   ''' </summary>
   Private _ProgressMsg1 As String

   ''' <summary>
   ''' "ProgressMsg2"
   ''' </summary>
   Public Const ProgressMsg2PropertyName As String = "ProgressMsg2"

   ''' <summary>
   ''' Backing field for <see cref="ProgressMsg2"/>
   ''' </summary>
   Private _ProgressMsg2 As String

   ''' <summary>
   ''' "ProgressPercent"
   ''' </summary>
   Public Const ProgressPercentPropertyName As String = "ProgressPercent"

   ''' <summary>
   ''' "StepsCount"
   ''' </summary>
   Public Const StepsCountPropertyName As String = "StepsCount"

   ''' <summary>
   ''' Backing field for <see cref="StepsCount"/>
   ''' </summary>
   Private _StepsCount As Integer

   ''' <summary>
   ''' There is no range check, so steps below 0 or above StepsCount are accepted. Only the
   ''' percentage is clamped.
   ''' </summary>
   Public Property CurrentStep As Integer
      Get
         Return _CurrentStep
      End Get
      Set(ByVal value As Integer)
         If value <> _CurrentStep Then
            _CurrentStep = value
            OnPropertyChanged(CurrentStepPropertyName)
            ' Publish progress in percent.
            OnPropertyChanged(ProgressPercentPropertyName)
         End If
      End Set
   End Property
   Public Property ProgressMsg1 As String
      Get
         Return _ProgressMsg1
      End Get
      Set(ByVal value As String)
         ' The VB <> operator treats Nothing and "" as equal for strings, so replacing Nothing
         ' with "" raises no event.
         If value <> _ProgressMsg1 Then
            _ProgressMsg1 = value
            OnPropertyChanged(ProgressMsg1PropertyName)
         End If
      End Set
   End Property
   Public Property ProgressMsg2 As String
      Get
         Return _ProgressMsg2
      End Get
      Set(ByVal value As String)
         If value <> _ProgressMsg2 Then
            _ProgressMsg2 = value
            OnPropertyChanged(ProgressMsg2PropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Aktueller Fortschritt in Prozent (0-100).
   ''' </summary>
   Public ReadOnly Property ProgressPercent As Double
      Get
         Dim dblResult As Double = 0

         ' Without this guard, 100 / 0 would give Infinity for a Double. With a StepsCount of 0,
         ' the result stays at 0.
         If StepsCount <> 0 Then
            ' For example, step 3 of 8 gives 3 × 12.5 = 37.5. Step 10 of 8 would give 125 and is
            ' clamped to 100, and negative values are clamped to 0.
            dblResult = CurrentStep * (100 / StepsCount)
            dblResult = Math.Max(0, Math.Min(100, dblResult))
         End If
         Return dblResult
      End Get
   End Property
   Public Property StepsCount As Integer
      Get
         Return _StepsCount
      End Get
      Set(ByVal value As Integer)
         If value <> _StepsCount Then
            _StepsCount = value
            OnPropertyChanged(StepsCountPropertyName)
            ' Publish progress in percent.
            OnPropertyChanged(ProgressPercentPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Each assignment notifies only if its value changes. Resetting CurrentStep and then StepsCount
   ''' can raise the ProgressPercent notification twice.
   ''' </summary>
   Public Sub Clear()
      ProgressMsg1 = String.Empty
      ProgressMsg2 = String.Empty
      CurrentStep = 0
      StepsCount = 0
   End Sub
End Class
End Namespace
