' Stores one month's business figures as a single record for a data-bound view, plus two row types
' used for per-project breakdowns. BWA exposes each value as a property whose setter stores the
' value and raises a change notification through the inherited OnPropertyChanged. Most numeric
' setters also set the shared Update flag. Six of them recompute cost per productive hour, so the
' derived number and its euro text stay in step with their inputs. CalcParaStdVerSatz is a plain
' holder without notifications, kept in BWA.ListCalcParaStdVerSatz. StdUeberschussBerechnung rows,
' kept in BWA.StdUeberschussberechnungList, recompute their Differenz whenever either of its two
' operands is set.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Common.VB.Classes
Namespace DataClasses


    ''' <summary>
    ''' One record per Monat/Jahr. Inputs, derived values and display strings live side by side.
    ''' Each setter decides for itself whether it notifies, whether it marks the record through
    ''' Update, and whether it triggers the cost-per-hour recalculation.
    ''' </summary>
    Public Class BWA
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Writes backing fields directly, so no notifications fire and Update keeps its default
        ''' False. The two list fields are not assigned here and stay Nothing until a caller sets
        ''' them. _IsChecked and _UeberschussGutStunden are not touched and keep their declared
        ''' defaults.
        ''' </summary>
        Public Sub New()

            _RecordNr = 0
            _Datum = Nothing
            _Monat = 0
            _Jahr = 0 ' Jahreszahl Angabe z.B 15 = Jahr 2015
            _MonatDisplay = ""

            _Erloese = 0.00
            _Material = 0.00
            _Fremdleistung = 0.00
            _Maschinenkosten = 0.00
            _Gesamtkosten = 0.00
            _NeutralAufwand = 0.00
            _NeutralErtrag = 0.00
            _SonstigeErloese = 0.00
            _KalkKosten = 0.00

            _ProduktivStunden = 0.00
            _ToolTipProduktivStunden = ""
            _KostenProduktivStunden = 0.00
            _ToolTipKostenProduktivStunden = ""
            _KostenProduktivStundenCurrencyFormat = ""

            _Lohnwerte = 0.00
            _StundenVerrechnungssatzMittel = 0.00
            _ToolTipStundenVerrechnungssatzMittel = ""
            _StundenVerrechnungssatzMittelCurrencyFormat = ""

            _LohnwerteDetailInfo = ""
            _StundenVerrechnungssatzMittelDetailInfo = ""

            _DiffKostenKalkStunden = 0.00
            _ToolTipDiffKostenKalkStunden = ""
            _DiffKostenKalkStundenCurrencyFormat = ""

        End Sub

        ''' <summary>
        ''' Selection flag. Its setter notifies but does not set Update, so checking a row does not
        ''' count as a data change.
        ''' </summary>
        Private _IsChecked As Boolean
        Public Property IsChecked() As Boolean
            Get
                Return _IsChecked
            End Get
            Set(ByVal value As Boolean)
                _IsChecked = value
                OnPropertyChanged(IsCheckedPropertyName)
            End Set
        End Property
        Public Const IsCheckedPropertyName As String = "IsChecked"


        ''' <summary>
        ''' Change marker shared by most value setters, which write True into _Update and then raise
        ''' UpdatePropertyName themselves. Nothing in this class sets it back to False, so clearing
        ''' it is left to the caller.
        ''' </summary>
        Private _Update As Boolean
        Public Property Update() As Boolean
            Get
                Return _Update
            End Get
            Set(ByVal value As Boolean)
                _Update = value
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const UpdatePropertyName As String = "Update"

        ''' <summary>
        ''' Unlike most properties here, the setter raises no notification and does not set Update.
        ''' A new RecordNr is therefore not pushed to bound views.
        ''' </summary>
        Private _RecordNr As Integer = 0
        Public Property RecordNr() As Integer
            Get
                Return _RecordNr
            End Get
            Set(ByVal value As Integer)
                _RecordNr = value
            End Set
        End Property
        Public Const RecordNrPropertyName As String = "RecordNr"

        ''' <summary>
        ''' Nullable, so Nothing stands for a record without a date. Setting it notifies but does
        ''' not set Update.
        ''' </summary>
        Private _Datum As Date? = Nothing
        Public Property Datum() As Date?
            Get
                Return _Datum
            End Get
            Set(ByVal value As Date?)
                _Datum = value
                OnPropertyChanged(DatumPropertyName)
            End Set
        End Property
        Public Const DatumPropertyName As String = "Datum"


        ''' <summary>
        ''' Only values 1 to 12 produce a month name in MonatDisplay. Setting Monat or Jahr raises
        ''' no notification for MonatDisplay, so a bound view must re-read it some other way.
        ''' </summary>
        Private _Monat As Integer = 0
        Public Property Monat() As Integer
            Get
                Return _Monat
            End Get
            Set(ByVal value As Integer)
                _Monat = value
                OnPropertyChanged(MonatPropertyName)
            End Set
        End Property
        Public Const MonatPropertyName As String = "Monat"

        Private _Jahr As Integer = 0
        Public Property Jahr() As Integer
            Get
                Return _Jahr
            End Get
            Set(ByVal value As Integer)
                _Jahr = value
                OnPropertyChanged(JahrPropertyName)
            End Set
        End Property
        Public Const JahrPropertyName As String = "Jahr"

        ''' <summary>
        ''' Holds the last text built by MonatDisplay. It is reused when Monat is out of range.
        ''' </summary>
        Private _MonatDisplay As String = ""
        ''' <summary>
        ''' Rebuilt on every read from Monat and Jahr. It has no setter, and nothing in this class
        ''' raises MonatDisplayPropertyName.
        ''' </summary>
        Public ReadOnly Property MonatDisplay() As String
            Get

                ' Example: Monat 3 and Jahr 15 give "März 15". The year is printed as stored, not
                ' expanded to four digits. For Monat 0 or 13 no case matches, so the previous
                ' cached text is returned, or "" if none was ever built.
                Select Case Monat
                    Case 1
                        _MonatDisplay = "Januar " & Jahr.ToString
                    Case 2
                        _MonatDisplay = "Februar " & Jahr.ToString
                    Case 3
                        _MonatDisplay = "März " & Jahr.ToString
                    Case 4
                        _MonatDisplay = "April " & Jahr.ToString
                    Case 5
                        _MonatDisplay = "Mai " & Jahr.ToString
                    Case 6
                        _MonatDisplay = "Juni " & Jahr.ToString
                    Case 7
                        _MonatDisplay = "Juli " & Jahr.ToString
                    Case 8
                        _MonatDisplay = "August " & Jahr.ToString
                    Case 9
                        _MonatDisplay = "September " & Jahr.ToString
                    Case 10
                        _MonatDisplay = "Oktober " & Jahr.ToString
                    Case 11
                        _MonatDisplay = "November " & Jahr.ToString
                    Case 12
                        _MonatDisplay = "Dezember " & Jahr.ToString
                End Select

                Return _MonatDisplay
            End Get
        End Property
        Public Const MonatDisplayPropertyName As String = "MonatDisplay"

        ''' <summary>
        ''' Revenue value. It is not one of the summands in CalcKostenProduktivStunden, so changing
        ''' it marks the record but leaves KostenProduktivStunden unchanged.
        ''' </summary>
        Private _Erloese As Double = 0.00

        Public Property Erloese() As Double
            Get
                Return _Erloese
            End Get
            Set(ByVal value As Double)
                _Erloese = value
                OnPropertyChanged(ErloesePropertyName)
                ' The backing field is written instead of the Update property, so the change
                ' marker is raised by the explicit notification on the next line. The same two
                ' steps end most numeric setters below.
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const ErloesePropertyName As String = "Erloese"


        ''' <summary>
        ''' Material, Fremdleistung and Maschinenkosten follow the Erloese pattern: they notify and
        ''' mark the record, but do not feed the cost-per-hour calculation.
        ''' </summary>
        Private _Material As Double = 0.00

        Public Property Material() As Double
            Get
                Return _Material
            End Get
            Set(ByVal value As Double)
                _Material = value
                OnPropertyChanged(MaterialPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const MaterialPropertyName As String = "Material"

        Private _Fremdleistung As Double = 0.00
        Public Property Fremdleistung() As Double
            Get
                Return _Fremdleistung
            End Get
            Set(ByVal value As Double)
                _Fremdleistung = value
                OnPropertyChanged(FremdleistungPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const FremdleistungPropertyName As String = "Fremdleistung"

        Private _Maschinenkosten As Double = 0.00
        Public Property Maschinenkosten() As Double
            Get
                Return _Maschinenkosten
            End Get
            Set(ByVal value As Double)
                _Maschinenkosten = value
                OnPropertyChanged(MaschinenkostenPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const MaschinenkostenPropertyName As String = "Maschinenkosten"

        ''' <summary>
        ''' First of the five summands in CalcKostenProduktivStunden. Its setter recomputes the
        ''' derived value after storing the new total.
        ''' </summary>
        Private _Gesamtkosten As Double = 0.00
        Public Property Gesamtkosten() As Double
            Get
                Return _Gesamtkosten
            End Get
            Set(ByVal value As Double)
                _Gesamtkosten = value
                OnPropertyChanged(GesamtkostenPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                ' Goes through the KostenProduktivStunden setter rather than the field, so the
                ' euro text and Update are refreshed as well. Since that setter already notifies,
                ' the following line raises the same property name a second time.
                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)

            End Set
        End Property
        Public Const GesamtkostenPropertyName As String = "Gesamtkosten"

        Private _NeutralAufwand As Double = 0.00
        ''' <summary>
        ''' Summand in CalcKostenProduktivStunden. Like the other summands, it is added exactly as
        ''' stored, so a positive value raises the cost per hour.
        ''' </summary>
        Public Property NeutralAufwand() As Double
            Get
                Return _NeutralAufwand
            End Get
            Set(ByVal value As Double)
                _NeutralAufwand = value
                OnPropertyChanged(NeutralAufwandPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)
            End Set
        End Property
        Public Const NeutralAufwandPropertyName As String = "NeutralAufwand"

        Private _NeutralErtrag As Double = 0.00
        ''' <summary>
        ''' Added to the cost sum, not subtracted. A positive NeutralErtrag therefore raises
        ''' KostenProduktivStunden by NeutralErtrag / ProduktivStunden.
        ''' </summary>
        Public Property NeutralErtrag() As Double
            Get
                Return _NeutralErtrag
            End Get
            Set(ByVal value As Double)
                _NeutralErtrag = value
                OnPropertyChanged(NeutralErtragPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)

            End Set
        End Property
        Public Const NeutralErtragPropertyName As String = "NeutralErtrag"

        'SonstigeErloese

        Private _SonstigeErloese As Double = 0.00
        ''' <summary>
        ''' Also added to the cost sum as stored. For example, 480 with 240 productive hours adds
        ''' 2.00 to KostenProduktivStunden.
        ''' </summary>
        Public Property SonstigeErloese() As Double
            Get
                Return _SonstigeErloese
            End Get
            Set(ByVal value As Double)
                _SonstigeErloese = value
                OnPropertyChanged(SonstigeErloesePropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)

            End Set
        End Property
        Public Const SonstigeErloesePropertyName As String = "SonstigeErloese"

        Private _KalkKosten As Double = 0.00
        ''' <summary>
        ''' Last of the five summands. Setting it recomputes KostenProduktivStunden the same way as
        ''' the other cost inputs.
        ''' </summary>
        Public Property KalkKosten() As Double
            Get
                Return _KalkKosten
            End Get
            Set(ByVal value As Double)
                _KalkKosten = value
                OnPropertyChanged(KalkKostenPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)

            End Set
        End Property
        Public Const KalkKostenPropertyName As String = "KalkKosten"

        Private _ProduktivStunden As Double = 0.00
        ''' <summary>
        ''' Divisor of the cost-per-hour calculation. A value of 0 or below makes
        ''' CalcKostenProduktivStunden return 0 instead of dividing.
        ''' </summary>
        Public Property ProduktivStunden() As Double
            Get
                Return _ProduktivStunden
            End Get
            Set(ByVal value As Double)
                _ProduktivStunden = value
                OnPropertyChanged(ProduktivStundenPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

                ' The recalculation is needed here too, because the divisor changed even if no
                ' cost input did.
                KostenProduktivStunden = CalcKostenProduktivStunden()
                OnPropertyChanged(KostenProduktivStundenPropertyName)

            End Set
        End Property
        Public Const ProduktivStundenPropertyName As String = "ProduktivStunden"

        Private _ToolTipProduktivStunden As String = ""
        ''' <summary>
        ''' Tooltip text for the hours column. Tooltip setters notify but never set Update, so
        ''' tooltip changes do not mark the record.
        ''' </summary>
        Public Property ToolTipProduktivStunden() As String
            Get
                Return _ToolTipProduktivStunden
            End Get
            Set(ByVal value As String)
                _ToolTipProduktivStunden = value
                OnPropertyChanged(ToolTipProduktivStundenPropertyName)
            End Set
        End Property
        Public Const ToolTipProduktivStundenPropertyName As String = "ToolTipProduktivStunden"

        Private _ToolTipKostenProduktivStunden As String = ""
        Public Property ToolTipKostenProduktivStunden() As String
            Get
                Return _ToolTipKostenProduktivStunden
            End Get
            Set(ByVal value As String)
                _ToolTipKostenProduktivStunden = value
                OnPropertyChanged(ToolTipKostenProduktivStundenPropertyName)
            End Set
        End Property
        Public Const ToolTipKostenProduktivStundenPropertyName As String = "ToolTipKostenProduktivStunden"

        Private _KostenProduktivStunden As Double = 0.00
        ''' <summary>
        ''' Derived value, normally written by the cost and hours setters through
        ''' CalcKostenProduktivStunden. It can also be set directly, and that value holds until the
        ''' next input changes it.
        ''' </summary>
        Public Property KostenProduktivStunden() As Double
            Get
                Return _KostenProduktivStunden
            End Get
            Set(ByVal value As Double)
                _KostenProduktivStunden = value
                OnPropertyChanged(KostenProduktivStundenPropertyName)
                ' The euro text goes into the backing field so that the CurrencyFormat setter's
                ' own Update step is not repeated. Example: 45.5 becomes "45.50 €" (with the
                ' current culture's decimal separator).
                _KostenProduktivStundenCurrencyFormat = _KostenProduktivStunden.ToString("0.00") & " €"
                OnPropertyChanged(KostenProduktivStundenCurrencyFormatPropertyName)

                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const KostenProduktivStundenPropertyName As String = "KostenProduktivStunden"

        Private _KostenProduktivStundenCurrencyFormat As String = ""
        ''' <summary>
        ''' Display copy of KostenProduktivStunden. Writing it directly does not change the number,
        ''' and the next write of KostenProduktivStunden overwrites it.
        ''' </summary>
        Public Property KostenProduktivStundenCurrencyFormat() As String
            Get
                Return _KostenProduktivStundenCurrencyFormat
            End Get
            Set(ByVal value As String)
                _KostenProduktivStundenCurrencyFormat = value
                OnPropertyChanged(KostenProduktivStundenCurrencyFormatPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)

            End Set
        End Property
        Public Const KostenProduktivStundenCurrencyFormatPropertyName As String = "KostenProduktivStundenCurrencyFormat"


        Private _DiffKostenKalkStunden As Double = 0.00
        ''' <summary>
        ''' Not computed anywhere in this class; its value comes from outside. The setter keeps the
        ''' euro text in step, in the same way as KostenProduktivStunden.
        ''' </summary>
        Public Property DiffKostenKalkStunden() As Double
            Get
                Return _DiffKostenKalkStunden
            End Get
            Set(ByVal value As Double)
                _DiffKostenKalkStunden = value
                OnPropertyChanged(DiffKostenKalkStundenPropertyName)

                ' Same formatting rule as the other currency texts. For example, -12.345 becomes
                ' "-12.35 €" after rounding to two decimals by the format string.
                _DiffKostenKalkStundenCurrencyFormat = _DiffKostenKalkStunden.ToString("0.00") & " €"
                OnPropertyChanged(DiffKostenKalkStundenCurrencyFormatPropertyName)

                _Update = True
                OnPropertyChanged(UpdatePropertyName)

            End Set
        End Property
        Public Const DiffKostenKalkStundenPropertyName As String = "DiffKostenKalkStunden"


        Private _ToolTipDiffKostenKalkStunden As String = ""
        ''' <summary>
        ''' Listeners receive the constant's string value, which matches this property's name.
        ''' </summary>
        Public Property ToolTipDiffKostenKalkStunden() As String
            Get
                Return _ToolTipDiffKostenKalkStunden
            End Get
            Set(ByVal value As String)
                _ToolTipDiffKostenKalkStunden = value
                OnPropertyChanged(ToolTipDiffKostenKalkStundenlPropertyName)
            End Set
        End Property
        Public Const ToolTipDiffKostenKalkStundenlPropertyName As String = "ToolTipDiffKostenKalkStunden"

        Private _DiffKostenKalkStundenCurrencyFormat As String = ""

        ''' <summary>
        ''' Display copy of DiffKostenKalkStunden. It is overwritten whenever the number is set
        ''' again.
        ''' </summary>
        Public Property DiffKostenKalkStundenCurrencyFormat() As String
            Get
                Return _DiffKostenKalkStundenCurrencyFormat
            End Get
            Set(ByVal value As String)
                _DiffKostenKalkStundenCurrencyFormat = value
                OnPropertyChanged(DiffKostenKalkStundenCurrencyFormatPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property

        Public Const DiffKostenKalkStundenCurrencyFormatPropertyName As String = "DiffKostenKalkStundenCurrencyFormat"


        Private _UeberschussGutStunden As Double = 0.00
        ''' <summary>
        ''' Assigned from outside and not derived here. The constructor does not reset it, but the
        ''' field initializer starts it at 0.
        ''' </summary>
        Public Property UeberschussGutStunden() As Double
            Get
                Return _UeberschussGutStunden
            End Get
            Set(ByVal value As Double)
                _UeberschussGutStunden = value
                OnPropertyChanged(UeberschussGutStundenPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const UeberschussGutStundenPropertyName As String = "UeberschussGutStunden"


        Private _StdUeberschussberechnungList As List(Of StdUeberschussBerechnung)
        ''' <summary>
        ''' Rows for the per-project hours breakdown. A notification is raised only when a new list
        ''' is assigned, because adding or removing items in a List(Of T) raises no change event.
        ''' </summary>
        Public Property StdUeberschussberechnungList() As List(Of StdUeberschussBerechnung)
            Get
                Return _StdUeberschussberechnungList
            End Get
            Set(ByVal value As List(Of StdUeberschussBerechnung))
                _StdUeberschussberechnungList = value
                OnPropertyChanged(StdUeberschussberechnungListPropertyName)
            End Set
        End Property
        Public Const StdUeberschussberechnungListPropertyName As String = "StdUeberschussberechnungList"

        Private _Lohnwerte As Double = 0.00
        ''' <summary>
        ''' Set from outside, with the matching breakdown text held in LohnwerteDetailInfo. Setting
        ''' it marks the record but triggers no calculation.
        ''' </summary>
        Public Property Lohnwerte() As Double
            Get
                Return _Lohnwerte
            End Get
            Set(ByVal value As Double)
                _Lohnwerte = value
                OnPropertyChanged(LohnwertePropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const LohnwertePropertyName As String = "Lohnwerte"

        Private _StundenVerrechnungssatzMittel As Double = 0.00
        ''' <summary>
        ''' Average hourly rate, supplied from outside. The setter refreshes its euro text through
        ''' the backing field before marking the record.
        ''' </summary>
        Public Property StundenVerrechnungssatzMittel() As Double
            Get
                Return _StundenVerrechnungssatzMittel
            End Get
            Set(ByVal value As Double)
                _StundenVerrechnungssatzMittel = value
                OnPropertyChanged(StundenVerrechnungssatzMittelPropertyName)

                _StundenVerrechnungssatzMittelCurrencyFormat = _StundenVerrechnungssatzMittel.ToString("0.00") & " €"
                OnPropertyChanged(StundenVerrechnungssatzMittelCurrencyFormatPropertyName)

                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const StundenVerrechnungssatzMittelPropertyName As String = "StundenVerrechnungssatzMittel"

        Private _ToolTipStundenVerrechnungssatzMittel As String = ""
        ''' <summary>
        ''' Tooltip for the average-rate column. Like the other tooltips, it does not set Update.
        ''' </summary>
        Public Property ToolTipStundenVerrechnungssatzMittel() As String
            Get
                Return _ToolTipStundenVerrechnungssatzMittel
            End Get
            Set(ByVal value As String)
                _ToolTipStundenVerrechnungssatzMittel = value
                OnPropertyChanged(ToolTipStundenVerrechnungssatzMittelPropertyName)
            End Set
        End Property
        Public Const ToolTipStundenVerrechnungssatzMittelPropertyName As String = "ToolTipStundenVerrechnungssatzMittel"


        Private _StundenVerrechnungssatzMittelCurrencyFormat As String = ""
        ''' <summary>
        ''' Display copy of StundenVerrechnungssatzMittel. It is replaced the next time the number
        ''' is set.
        ''' </summary>
        Public Property StundenVerrechnungssatzMittelCurrencyFormat() As String
            Get
                Return _StundenVerrechnungssatzMittelCurrencyFormat
            End Get
            Set(ByVal value As String)
                _StundenVerrechnungssatzMittelCurrencyFormat = value
                OnPropertyChanged(StundenVerrechnungssatzMittelCurrencyFormatPropertyName)
                _Update = True
                OnPropertyChanged(UpdatePropertyName)
            End Set
        End Property
        Public Const StundenVerrechnungssatzMittelCurrencyFormatPropertyName As String = "StundenVerrechnungssatzMittelCurrencyFormat"

        Private _LohnwerteDetailInfo As String = ""
        ''' <summary>
        ''' Detail texts are display-only: their setters notify under the constants below but never
        ''' set Update.
        ''' </summary>
        Public Property LohnwerteDetailInfo() As String
            Get
                Return _LohnwerteDetailInfo
            End Get
            Set(ByVal value As String)
                _LohnwerteDetailInfo = value
                OnPropertyChanged(LohnwerteDetailInfoFormatPropertyName)
            End Set
        End Property
        Public Const LohnwerteDetailInfoFormatPropertyName As String = "LohnwerteDetailInfo"

        Private _StundenVerrechnungssatzMittelDetailInfo As String = ""
        Public Property StundenVerrechnungssatzMittelDetailInfo() As String
            Get
                Return _StundenVerrechnungssatzMittelDetailInfo
            End Get
            Set(ByVal value As String)
                _StundenVerrechnungssatzMittelDetailInfo = value
                OnPropertyChanged(StundenVerrechnungssatzMittelDetailInfoFormatPropertyName)
            End Set
        End Property
        Public Const StundenVerrechnungssatzMittelDetailInfoFormatPropertyName As String = "StundenVerrechnungssatzMittelDetailInfo"

        Private _ListCalcParaStdVerSatz As List(Of CalcParaStdVerSatz)
        ''' <summary>
        ''' Per-project inputs behind StundenVerrechnungssatzMittel. The setter raises no
        ''' notification, so a newly assigned list is not announced to bound views.
        ''' </summary>
        Public Property ListCalcParaStdVerSatz() As List(Of CalcParaStdVerSatz)
            Get
                Return _ListCalcParaStdVerSatz
            End Get
            Set(ByVal value As List(Of CalcParaStdVerSatz))
                _ListCalcParaStdVerSatz = value
            End Set
        End Property
        Public Const ListCalcParaStdVerSatzPropertyName As String = "ListCalcParaStdVerSatz"

        ''' <summary>
        ''' Cost per productive hour: (Gesamtkosten + NeutralAufwand + NeutralErtrag +
        ''' SonstigeErloese + KalkKosten) / ProduktivStunden, rounded to two decimals. Example:
        ''' 10000 + 500 + 0 + 0 + 300 = 10800 over 240 hours gives 45.00. The current property
        ''' values are read, so each setter must store its new value before calling this.
        ''' </summary>
        Private Function CalcKostenProduktivStunden() As Double

            Dim tmp As Double = 0.0

            ' This guard prevents a division by zero (or by negative hours). In that case the
            ' result stays 0.
            If Me.ProduktivStunden > 0 Then
                tmp = Math.Round((Me.Gesamtkosten + Me.NeutralAufwand + Me.NeutralErtrag + Me.SonstigeErloese + Me.KalkKosten) / Me.ProduktivStunden, 2)

            End If
            ' tmp is already rounded or is 0 here, so this second rounding leaves the value
            ' unchanged.
            Return Math.Round(tmp, 2)

        End Function
        'Klasse halten die innerhalb des BetriebsergebnisProdStundenWindow als Liste für die Spalte "StundenVerrechnungssatzMittel" zugewiesen ist.
        'Halten die Info zu wie Viel Volumen ein Zugehöriger Lohnwerte aus einem Projekt den Stundenwert/h gerechnet hat
    End Class

    ''' <summary>
    ''' Plain data row with no change notifications. Values written to it reach a view only when the
    ''' owning list is read again.
    ''' </summary>
    Public Class CalcParaStdVerSatz
        Public Sub New()

        End Sub
        Private _PrjNr As String
        ''' <summary>
        ''' Project identifier of this row. Nothing in this class validates it or checks it for
        ''' duplicates.
        ''' </summary>
        Public Property PrjNr() As String
            Get
                Return _PrjNr
            End Get
            Set(ByVal value As String)

                _PrjNr = value

            End Set
        End Property

        Private _Reparatur As Boolean
        Public Property Reparatur() As Boolean
            Get
                Return _Reparatur
            End Get
            Set(ByVal value As Boolean)

                _Reparatur = value

            End Set
        End Property

        Private _Lohnwert As Double
        Public Property Lohnwert() As Double
            Get
                Return _Lohnwert
            End Get
            Set(ByVal value As Double)

                _Lohnwert = value

            End Set
        End Property

        Private _VerLohn As Double
        Public Property VerLohn() As Double
            Get
                Return _VerLohn
            End Get
            Set(ByVal value As Double)

                _VerLohn = value

            End Set
        End Property

        Private _Ist_StdProjekt As Double
        Public Property Ist_StdProjekt() As Double
            Get
                Return _Ist_StdProjekt
            End Get
            Set(ByVal value As Double)

                _Ist_StdProjekt = value

            End Set
        End Property

        ''' <summary>
        ''' Stored as given. Nothing in this class derives it from Lohnwert, VerLohn or
        ''' Ist_StdProjekt.
        ''' </summary>
        Private _Stundenverrechnungssatz As Double = 0.00
        Public Property Stundenverrechnungssatz() As Double
            Get
                Return _Stundenverrechnungssatz
            End Get
            Set(ByVal value As Double)
                _Stundenverrechnungssatz = value
            End Set
        End Property

    End Class


    'Klasse wird für Lohnwerte/h Detailanalyse im childwindow benötigt.
    Public Class StdUeberschussBerechnung
        Inherits PropertyChangedBase

        Private _PrjNr As String = ""
        ''' <summary>
        ''' Project identifier shown in the breakdown row. Setting it notifies but does not affect
        ''' Differenz.
        ''' </summary>
        Public Property PrjNr() As String
            Get
                Return _PrjNr
            End Get
            Set(ByVal value As String)
                _PrjNr = value
                OnPropertyChanged(PrjNrPropertyName)
            End Set
        End Property
        Public Const PrjNrPropertyName As String = "PrjNr"

        Private _KundenName As String = ""
        Public Property KundenName() As String
            Get
                Return _KundenName
            End Get
            Set(ByVal value As String)
                _KundenName = value
                OnPropertyChanged(KundenNamePropertyName)
            End Set
        End Property
        Public Const KundenNamePropertyName As String = "KundenName"


        Private _Lohnwerte As Double = 0.00
        ''' <summary>
        ''' Setting this operand refreshes Differenz through the backing field and raises its
        ''' notification, so the row stays consistent without going through the Differenz setter.
        ''' </summary>
        Public Property Lohnwerte() As Double
            Get
                Return _Lohnwerte
            End Get
            Set(ByVal value As Double)
                _Lohnwerte = value
                OnPropertyChanged(LohnwertePropertyName)
                _Differenz = CalcDifferenz()
                OnPropertyChanged(DifferenzPropertyName)
            End Set
        End Property
        Public Const LohnwertePropertyName As String = "Lohnwerte"

        Private _IstStdPrjErg As Double = 0.00 'ist Ueberschuss bei Std. Verrechnungssatz von 37.5/h
        ''' <summary>
        ''' Second operand of Differenz. It is recomputed here for the same reason as in Lohnwerte,
        ''' so the order in which the two are set does not matter.
        ''' </summary>
        Public Property IstStdPrjErg() As Double
            Get
                Return _IstStdPrjErg
            End Get
            Set(ByVal value As Double)
                _IstStdPrjErg = value
                OnPropertyChanged(IstStdPrjErgPropertyName)
                _Differenz = CalcDifferenz()
                OnPropertyChanged(DifferenzPropertyName)
            End Set
        End Property
        Public Const IstStdPrjErgPropertyName As String = "IstStdPrjErg"


        Private _Differenz As Double = 0.00 ' Differenz von (IstStdPrjErg - Lohnwerte)
        ''' <summary>
        ''' A direct write overrides the computed difference. The override lasts only until
        ''' Lohnwerte or IstStdPrjErg is set again.
        ''' </summary>
        Public Property Differenz() As Double
            Get
                Return _Differenz
            End Get
            Set(ByVal value As Double)
                _Differenz = value
                OnPropertyChanged(DifferenzPropertyName)
            End Set
        End Property
        Public Const DifferenzPropertyName As String = "Differenz"

        ''' <summary>
        ''' Returns IstStdPrjErg minus Lohnwerte, without rounding. Example: 1200 and 900 give 300;
        ''' if Lohnwerte is larger, the result is negative.
        ''' </summary>
        Private Function CalcDifferenz() As Double
            Return Me.IstStdPrjErg - Me.Lohnwerte

        End Function

    End Class


End Namespace
