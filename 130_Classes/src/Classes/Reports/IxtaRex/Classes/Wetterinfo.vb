' Holds one weather entry read from XML and formats it for display. Raw values are kept as
' strings, except the date and the icon number. Datum, Temperatur and Niederschlag join these
' values into ready-made labels, and WetterIconFileName turns the icon number into an image file
' name.
Imports System.Xml.Linq
Imports Common.VB.Classes

Namespace Classes.Reports.IxtaRex.Classes
    Public Class WetterInfo

        Private _WetterDate As Date
        ''' <summary>
        ''' Holds the name of the WetterIconFileName property as text.
        ''' </summary>
        Public WetterIconFileNamePropertyName As String = "WetterIconFileName"

        Private _WetterIconNo As Integer
        Private _WetterHigh As String
        Private _WetterLow As String
        Private _WetterTag As String
        Private _WetterText As String
        Private _WetterNiederschlag As String


        ''' <summary>
        ''' Gives the weekday text from DateTimeFunctions.GetWochentag, followed by day and month in
        ''' brackets: a WetterDate of 3 March gives the weekday followed by " (03.03.)".
        ''' </summary>
        Public ReadOnly Property Datum() As String
            Get
                Return DateTimeFunctions.GetWochentag(WetterDate, False) & " (" & WetterDate.ToString("dd.MM.") & ")"
            End Get
        End Property


        Public ReadOnly Property Temperatur() As String
            Get
                ' Joins the stored texts without parsing them, so WetterLow "2" and WetterHigh "9"
                ' give "2˚C - 9˚C".
                Return WetterLow & "˚C" & " - " & WetterHigh & "˚C"
            End Get
        End Property


        Public ReadOnly Property Niederschlag() As String
            Get
                ' A stored "40" gives "40 % Niederschlag".
                Return WetterNiederschlag & " % Niederschlag"
            End Get
        End Property


        ' Datum
        Public Property WetterDate() As Date
            Get
                Return _WetterDate
            End Get
            Set(ByVal value As Date)
                _WetterDate = value
            End Set
        End Property

        ' Iconset
        Public ReadOnly Property WetterIconFileName() As String
            Get
                ' Only the numbers 0 to 47 map to an icon file, padded to two digits: 5 gives
                ' "05.png" and 47 gives "47.png", while -1 or 48 give "na.png".
                If (WetterIconNo < 0 Or WetterIconNo > 47) Then
                    Return "na.png"
                Else
                    Return WetterIconNo.ToString("00") & ".png"
                End If
            End Get
        End Property

        Public Property WetterIconNo() As Integer
            Get
                Return _WetterIconNo
            End Get
            Set(value As Integer)
                _WetterIconNo = value
            End Set
        End Property

        'Temperatur
        Public Property WetterHigh() As String
            Get
                Return _WetterHigh
            End Get
            Set(ByVal value As String)
                _WetterHigh = value
            End Set
        End Property

        Public Property WetterLow() As String
            Get
                Return _WetterLow
            End Get
            Set(ByVal value As String)
                _WetterLow = value
            End Set
        End Property

        Public Property WetterTag() As String
            Get
                Return _WetterTag
            End Get
            Set(ByVal value As String)
                _WetterTag = value
            End Set
        End Property

        Public Property WetterText() As String
            Get
                Return _WetterText
            End Get
            Set(ByVal value As String)
                _WetterText = value
            End Set
        End Property

        Public Property WetterNiederschlag() As String
            Get
                Return _WetterNiederschlag
            End Get
            Set(ByVal value As String)
                _WetterNiederschlag = value
            End Set
        End Property


        Public Sub FromXElem(pXElem As XElement)
            ' Reads each value from a child element of the same name, which must exist. WetterDate
            ' and WetterIconNo must be in XML schema format, and the rest are taken as raw text.
            WetterDate = Xml.XmlConvert.ToDateTime(pXElem.Element("WetterDate").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            WetterHigh = pXElem.Element("WetterHigh").Value
            WetterIconNo = Xml.XmlConvert.ToInt32(pXElem.Element("WetterIconNo").Value)
            WetterLow = pXElem.Element("WetterLow").Value
            WetterNiederschlag = pXElem.Element("WetterNiederschlag").Value
            WetterTag = pXElem.Element("WetterTag").Value
            WetterText = pXElem.Element("WetterText").Value
        End Sub
    End Class
End Namespace
