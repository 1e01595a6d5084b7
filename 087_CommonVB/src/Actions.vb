' Action names are defined as string constants and listed by reflection, so each new Public Const
' added here also appears in AllActions.
Imports System.Reflection

Public Class Actions

    Public Const KomplettErstellung As String = "KomplettErstellung"
    Public Const AnhaengeEinfuegen As String = "AnhaengeEinfuegen"
    Public Const Einlesen As String = "Einlesen"

    Public Shared ReadOnly Property AllActions As String()
        Get
            ' Const fields are literal; the IsInitOnly check keeps out ReadOnly fields.
            Return GetType(Actions).GetFields(BindingFlags.[Static] Or BindingFlags.Public Or BindingFlags.FlattenHierarchy).Where(Function(fi) fi.IsLiteral AndAlso Not fi.IsInitOnly).[Select](Function(c) CStr(c.GetValue(Nothing))).ToArray()
        End Get
    End Property

End Class
