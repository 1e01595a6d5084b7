' Keeps one current tenant id, which starts at 1 unless another is passed in. SetTenant raises
' OnTenantChanged with the old and new ids whenever it moves the id to a different value, and
' TenantChangedEventArgs carries that pair to handlers.
Namespace Multitenancy
Class TenantService
    Implements ITenantService

    Public Event OnTenantChanged As TenantChangedEventHandler Implements ITenantService.OnTenantChanged


    Private _tenant As Integer
    Public ReadOnly Property Tenant As Integer Implements ITenantService.Tenant
        Get
            Return _tenant
        End Get
    End Property


    Public Sub New()
        Me.New(1)
    End Sub

    Public Sub New(tenant As Integer)
        _tenant = tenant
    End Sub


    Public Function GetTenants() As Integer() Implements ITenantService.GetTenants
        Throw New NotImplementedException()
    End Function

    Public Sub SetTenant(tenant As Integer) Implements ITenantService.SetTenant
        ' Setting the same tenant again raises nothing; from tenant 1, SetTenant(1) does nothing,
        ' and SetTenant(3) raises with OldTenant 1 and NewTenant 3.
        If tenant <> _tenant Then
            Dim oldTenant = _tenant
            ' The field changes before the event is raised, so handlers that read Tenant already
            ' see the new id.
            _tenant = tenant
            RaiseEvent OnTenantChanged(Me, New TenantChangedEventArgs(oldTenant, _tenant))
        End If
    End Sub
End Class

Class TenantChangedEventArgs
    Inherits EventArgs

    Property NewTenant As Integer
    Property OldTenant As Integer

    Public Sub New(pOldTenant As Integer, pNewTenant As Integer)
        OldTenant = pOldTenant
        NewTenant = pNewTenant
    End Sub

End Class
End Namespace
