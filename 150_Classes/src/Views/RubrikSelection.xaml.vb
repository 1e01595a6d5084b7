Namespace Views
    ''' <summary>
    ''' Has no content or code beyond the designer initialization.
    ''' </summary>
    Public Class RubrikSelection
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class
End Namespace
