''' <summary>
''' Einstellungen des WinArchiv Programms
''' </summary>
''' <remarks>Wichtig ist es hier sauber zu programmieren, da außer der Sprache keine Default Parameter eingestellt werden   
'''          Wenn ein weiterer neuer Parameter hinzugefügt wird, muss dieser berücksichtigt werden!</remarks>
Namespace Common.VB.Data.Entities
    Public Class XArchivEinstellungen
        Inherits EinstellungenBase

        ''' <summary>
        ''' Each name constant must equal its property name exactly, because it is what
        ''' OnPropertyChanged raises and what listeners match on.
        ''' </summary>
        Public Const NurAnrufeMitNotizAnzeigenPropertyName As String = "NurAnrufeMitNotizAnzeigen"
        Public Const StichtagPropertyName As String = "Stichtag"

        Private _NurAnrufeMitNotizAnzeigen As Boolean
        Private _Stichtag As Nullable(Of Date) = Nothing

        ''' <summary>
        ''' Stichtag zur Unterdrückung von Warnungen und Tageserinnerungen bei Überfälligkeit
        ''' </summary>
        Public Property Stichtag As Nullable(Of Date)
            Get
                Return _Stichtag
            End Get
            Set(value As Nullable(Of Date))
                ' If either side is Nothing, the comparison yields Nothing, so setting Nothing
                ' always stores and notifies, even when Stichtag is already Nothing.
                If Not (value = _Stichtag).GetValueOrDefault() Then
                    _Stichtag = value
                    OnPropertyChanged(StichtagPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nur Anrufe mit Notiz anzeigen
        ''' </summary>
        Public Property NurAnrufeMitNotizAnzeigen As Boolean
            Get
                Return _NurAnrufeMitNotizAnzeigen
            End Get
            Set(value As Boolean)
                If value <> _NurAnrufeMitNotizAnzeigen Then
                    _NurAnrufeMitNotizAnzeigen = value
                    OnPropertyChanged(NurAnrufeMitNotizAnzeigenPropertyName)
                End If
            End Set
        End Property
    End Class
End Namespace
