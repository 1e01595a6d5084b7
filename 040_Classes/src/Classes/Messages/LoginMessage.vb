' MvvmLight message carrying a company number and a user number. Both values come in through the
' constructor, which accepts any Int32, including zero or negative values, without checks.
Imports GalaSoft.MvvmLight.Messaging

Namespace Classes.Messages
Public Class LoginMessage
    Inherits MessageBase

    Private _CompanyNo As Int32
    Public Property CompanyNo As Int32
        Get
            Return _CompanyNo
        End Get
        Set(value As Int32)
            _CompanyNo = value
        End Set
    End Property

    Private _UserNo As Int32
    Public Property UserNo As Int32
        Get
            Return _UserNo
        End Get
        Set(value As Int32)
            _UserNo = value
        End Set
    End Property

    Sub New(ByVal pintCompanyNo As Int32, pintUserNo As Int32)
        Me.CompanyNo = pintCompanyNo
        Me.UserNo = pintUserNo
    End Sub
End Class
End Namespace
