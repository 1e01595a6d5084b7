' Contract for loading tax groups, returned together as one array.
Namespace Logic.Repository.Contracts
Public Interface ITaxGroupRepository
    Function GetAll() As Data.TaxGroup()
End Interface
End Namespace
