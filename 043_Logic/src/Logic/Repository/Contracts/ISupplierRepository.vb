' Contract for loading supplier records, returned together as one array.
Imports Logic.Configuration

Namespace Logic.Repository.Contracts
Public Interface ISupplierRepository
    Function GetAll() As Data.Supplier()
End Interface
End Namespace
