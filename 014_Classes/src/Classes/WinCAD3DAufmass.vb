' Turns the XML text of a CAD drag-and-drop into a flat list of measurement records.
' CheckDragAndDropXMLTextFormat tests the exact opening of the text.
' ReadAufmasseFromDragAndDropXMLText loads the text and passes each child of the root to
' InitByDragAndDropXMLNode, which sets the type from the element name, reads the attributes, and
' splits a flaeche element into one record per child of its first child.
' ProjektPosViewModel.AddWinCAD3DAufmass later takes each record's Name, Formel and
' MengeKalkuliert.
Imports System.IO
Imports System.Windows
Imports System.Xml
Namespace Classes
    Public Class WinCAD3DAufmass
        Public Enum EnumAufmassTyp
            Unbekannt = 0
            Kante = 1
            Flaeche = 2
            Punkt = 3
        End Enum

#Region "Properties"
        Private _AufmassTyp As EnumAufmassTyp = EnumAufmassTyp.Unbekannt
        Public Property AufmassTyp() As EnumAufmassTyp
            Get
                Return _AufmassTyp
            End Get
            Set(ByVal value As EnumAufmassTyp)
                _AufmassTyp = value
            End Set
        End Property

        Private _Formel As String = ""
        Public Property Formel() As String
            Get
                Return _Formel
            End Get
            Set(ByVal value As String)
                _Formel = value
            End Set
        End Property

        Public ReadOnly Property MengeKalkuliert As Double
            Get
                ' This factor-weighted quantity is used by ProjektPosViewModel: TypFaktor 2 and
                ' Menge 3.5 give 7, and with the default factor of 1 it equals Menge.
                Return Me.TypFaktor * Me.GetMenge
            End Get
        End Property
        Private _Menge As Double = 0
        Public Function GetMenge() As Double
            Return _Menge
        End Function
        Public Sub SetMenge(value As Double)
            _Menge = value
        End Sub

        Private _Name As String = ""
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Private _TypFaktor As Double = 1.0
        Public Property TypFaktor() As Double
            Get
                Return _TypFaktor
            End Get
            Set(ByVal value As Double)
                _TypFaktor = value
            End Set
        End Property

#End Region

        Public Shared Function CheckDragAndDropXMLTextFormat(ByVal pstrXMLText As String) As Boolean
            CheckDragAndDropXMLTextFormat = False
            Try
                If Not String.IsNullOrEmpty(pstrXMLText) Then
                    ' A case-sensitive prefix test on the exact declaration, a single LF and an
                    ' sds_aufmass root. A CRLF break, another encoding label, or null or empty
                    ' text all return False.
                    CheckDragAndDropXMLTextFormat = pstrXMLText.StartsWith("<?xml version=""1.0"" encoding=""iso-8859-1""?>" & ControlChars.Lf & "<sds_aufmass>")
                End If
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinCAD3DAufmass.CheckDragAndDropXMLTextFormat()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Function

        Private Shared Function InitByDragAndDropXMLNode(ByVal pXmlNode As XmlNode) As List(Of WinCAD3DAufmass)
            InitByDragAndDropXMLNode = New List(Of WinCAD3DAufmass)
            Try
                Dim lisAufmasse As New List(Of WinCAD3DAufmass)
                Dim oAufmass As New WinCAD3DAufmass
                oAufmass.AufmassTyp = EnumAufmassTyp.Unbekannt

                ' Element and attribute names are lower-cased before matching, so Flaeche and
                ' FLAECHE both count as an area; any other name leaves the type Unbekannt.
                Select Case pXmlNode.Name.ToLower
                    Case "flaeche"
                        oAufmass.AufmassTyp = EnumAufmassTyp.Flaeche
                    Case "kante"
                        oAufmass.AufmassTyp = EnumAufmassTyp.Kante
                    Case "punkt"
                        oAufmass.AufmassTyp = EnumAufmassTyp.Punkt
                End Select

                For Each oAttrib As XmlAttribute In pXmlNode.Attributes
                    Select Case oAttrib.Name.ToLower
                        Case "name"
                            oAufmass.Name = oAttrib.Value
                        Case "formel"
                            oAufmass.Formel = oAttrib.Value
                        Case "menge"
                            Dim dblTemp As Double
                            ' Converts German-style numbers: "1.234,5" becomes "1234.5" and parses
                            ' invariantly as 1234.5. A parse failure jumps to the catch, and the
                            ' call returns an empty list.
                            Dim strTemp As String = oAttrib.Value.Replace(".", "").Replace(",", ".")
                            dblTemp = Double.Parse(strTemp, Globalization.CultureInfo.InvariantCulture)
                            oAufmass.SetMenge(dblTemp)
                            ' When logging is on, the raw value, converted text, stored quantity
                            ' and current culture are appended to WinCADImporterLog.txt under
                            ' AppSettings.Instance.VelveLorDatenPfad.
                            If AppSettings.Instance.Logging = True Then
                                Dim strLog As String = String.Format("{0} oAttrib.Value: {1}; strTemp={2}; oAufmass.Menge={3}; CurrentCulture={4}" & ControlChars.NewLine, {DateTime.Now.ToString, oAttrib.Value, strTemp, oAufmass.GetMenge, Globalization.CultureInfo.CurrentCulture.Name})
                                File.AppendAllText(AppSettings.Instance.VelveLorDatenPfad & "\WinCADImporterLog.txt", strLog)
                            End If
                        Case "typfaktor"
                            Dim strTemp As String = oAttrib.Value.Replace(".", "").Replace(",", ".")
                            oAufmass.TypFaktor = Double.Parse(strTemp, Globalization.CultureInfo.InvariantCulture)
                    End Select
                Next

                ' The area itself is not returned. Each child of its first child node is parsed
                ' recursively and becomes one record that keeps the area's type and TypFaktor,
                ' takes formula and quantity from the child, and joins both names: area "Wand"
                ' with child "K1" gives "Wand, K1". All of the area's attributes are read before
                ' this loop, so its TypFaktor is known whatever the attribute order.
                If oAufmass.AufmassTyp = EnumAufmassTyp.Flaeche Then
                    Dim lisFlaechenAufmasseKanten As New List(Of WinCAD3DAufmass)
                    Dim oAufmassKante As WinCAD3DAufmass
                    Dim oFlaechenAufmassKante As WinCAD3DAufmass
                    For Each oChildNode As XmlNode In pXmlNode.FirstChild.ChildNodes
                        ' Only the first record of each recursive result is used; an empty result
                        ' makes the index throw, which ends in the catch with an empty list.
                        oAufmassKante = WinCAD3DAufmass.InitByDragAndDropXMLNode(oChildNode)(0)
                        oFlaechenAufmassKante = New WinCAD3DAufmass()
                        oFlaechenAufmassKante.AufmassTyp = oAufmass.AufmassTyp
                        oFlaechenAufmassKante.TypFaktor = oAufmass.TypFaktor
                        oFlaechenAufmassKante.Name = oAufmass.Name & ", " & oAufmassKante.Name
                        oFlaechenAufmassKante.Formel = oAufmassKante.Formel
                        oFlaechenAufmassKante.SetMenge(oAufmassKante.GetMenge)
                        lisFlaechenAufmasseKanten.Add(oFlaechenAufmassKante)
                    Next
                    lisAufmasse.AddRange(lisFlaechenAufmasseKanten)
                Else
                    lisAufmasse.Add(oAufmass)
                End If

                ' Assigned only after all parsing succeeds; on an exception the initial empty list
                ' is returned.
                InitByDragAndDropXMLNode = lisAufmasse

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinCAD3DAufmass.InitByDragAndDropXMLNode()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Function

        Public Shared Function ReadAufmasseFromDragAndDropXMLText(ByVal pstrXMLText As String) As List(Of WinCAD3DAufmass)
            ReadAufmasseFromDragAndDropXMLText = New List(Of WinCAD3DAufmass)
            Try
                Dim oXmlDoc As New XmlDocument
                ' With no resolver, external DTDs or entities referenced in the text are not
                ' fetched.
                oXmlDoc.XmlResolver = Nothing
                Dim lisAufmasse As New List(Of WinCAD3DAufmass)
                oXmlDoc.LoadXml(pstrXMLText)

                ' Records are appended in document order, with areas already split into their
                ' children. Failures inside InitByDragAndDropXMLNode add nothing for that node,
                ' and only an error here, such as in LoadXml, leaves the whole result empty.
                For Each oXmlNode As XmlNode In oXmlDoc.DocumentElement.ChildNodes
                    lisAufmasse.AddRange(WinCAD3DAufmass.InitByDragAndDropXMLNode(oXmlNode))
                Next

                ReadAufmasseFromDragAndDropXMLText = lisAufmasse

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinCAD3DAufmass.ReadAufmasseFromDragAndDropXMLText()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Function


    End Class
End Namespace
