' Contract for loading invoices, returned together as one array.
Imports Logic.Configuration


Namespace Logic.Repository.Contracts
Public Interface IInvoiceRepository
    Function GetAll() As Data.Invoice()
End Interface
End Namespace
