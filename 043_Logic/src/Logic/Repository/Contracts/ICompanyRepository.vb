' Contract for loading company records, returned together as one array.
Imports Logic.Configuration

Namespace Logic.Repository.Contracts
Public Interface ICompanyRepository
    Function GetAll() As Data.Company()
End Interface
End Namespace
