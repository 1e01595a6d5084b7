' Contract for loading credit notes, returned together as one array.
Imports Logic.Configuration

Namespace Logic.Repository.Contracts
Public Interface ICreditNoteRepository
#Region "Select"

    Function GetAll() As Data.CreditNote()

#End Region

End Interface
End Namespace
