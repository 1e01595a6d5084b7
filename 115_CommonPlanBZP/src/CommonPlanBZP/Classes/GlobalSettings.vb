' Shared application settings that callers assign before use. The connection string and company
' number are derived from DataAccess on each read, and both throw InvalidOperationException when
' it is not set. The connection string also requires AppName.
Option Explicit On

Imports System.Data.SqlClient
Imports Common.VB.Classes
Imports Common.VB.Dialogs


Namespace CommonPlanBZP.Classes
Public Class GlobalSettings
    Public Shared Property AppName As String
    ''' <summary>
    ''' FeiertageXML builds its holiday file path from this value and throws when it is empty.
    ''' </summary>
    Public Shared Property AppPathServer As String
    Public Shared Property DataAccess As DataAccess
    Public Shared Property VelvelorPathServer As String ' 23044

    ''' <summary>
    ''' The string is rebuilt on every read, so changes to DataAccess or AppName apply to the next
    ''' connection opened.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionString_SQLClient() As String
        Get
            If IsNothing(DataAccess) Then
                Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
            End If

            If String.IsNullOrEmpty(AppName) Then
                Throw New InvalidOperationException("AppName leer")
            End If

            ' The database name is "Velvelor" plus the company number padded to three digits:
            ' FirmenNr 7 gives Velvelor007, 1234 gives Velvelor1234.
            Dim connectionStringSQLClient As String = "Data Source=" & DataAccess.Server & ";" & "Integrated Security=" & "false" & ";" & "UID=" & DataAccess.User & ";" & "PWD=" & DataAccess.Password & ";" & "initial catalog=Velvelor" & DataAccess.FirmenNr.ToString("000")
            ' The uppercased AppName is appended as Application Name, which lets SQL Server
            ' identify connections from this program.
            connectionStringSQLClient &= "; Application Name=" & AppName.ToUpper

            Return connectionStringSQLClient
        End Get
    End Property

    Public Shared ReadOnly Property FirmenNr() As Integer
        Get
            If IsNothing(DataAccess) Then
                Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
            End If

            Return DataAccess.FirmenNr
        End Get
    End Property
End Class
End Namespace
