' Contract for loading customer records, returned together as one array.
Imports Logic.Configuration

Namespace Logic.Repository.Contracts
Public Interface ICustomerRepository
    Function GetAll() As Data.Customer()
End Interface
End Namespace
