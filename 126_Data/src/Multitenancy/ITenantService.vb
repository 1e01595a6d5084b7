' Contract for a service that holds the current integer tenant, lists tenants, switches tenant and
' announces each switch.
Namespace Multitenancy
Interface ITenantService
    Event OnTenantChanged As TenantChangedEventHandler
    ReadOnly Property Tenant As Integer
    Function GetTenants() As Integer()
    Sub SetTenant(tenant As Integer)
End Interface

Friend Delegate Sub TenantChangedEventHandler(source As Object, args As TenantChangedEventArgs)
End Namespace
