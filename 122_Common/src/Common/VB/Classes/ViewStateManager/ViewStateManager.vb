' Saves and restores one setting per client type by handing values to a
' ViewStatePersistenceManager under a key built once in the constructor.
Imports Common.VB.Interfaces

Namespace Common.VB.Classes.ViewStateManager

    Public Class ViewStateManager
        Inherits MarshalByRefObject

        Private _VSM_KEY As String
        Private _PersistentManager As IViewStatePersistenceManager

        Public Sub New(sender As IViewStateManagerClient)
            ' The key joins this class's full name with the client's type name, for example
            ' "Common.VB.Classes.ViewStateManager.ViewStateManager_Zeitwerte". Every instance of
            ' one client type therefore shares a single stored value.
            _VSM_KEY = [GetType]().FullName + "_" + DirectCast(sender, Object).[GetType]().Name

            _PersistentManager = New ViewStatePersistenceManager()
        End Sub

        Public Sub SaveSetting(value As Object)
            ' Try to persist the setting
            _PersistentManager.SaveSetting(_VSM_KEY, value)
        End Sub

        Public Function RestoreSetting(Of T)() As T
            Dim retval = _PersistentManager.RestoreSetting(Of T)(_VSM_KEY)
            Return retval
        End Function

        Public Function GetInstance() As Object
            Return Me
        End Function

    End Class

End Namespace
