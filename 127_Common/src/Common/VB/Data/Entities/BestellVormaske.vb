' Holds the header data of an order as a plain object. Unlike the two entity classes beside it, it
' has no base class and raises no change notifications. Each setter stores its value at once
' without comparing it to the old one. String setters replace Nothing with empty text, and those
' with a MaxLen constant cut the text to that length; the Anschreiben, Schlusstext and
' Lieferanschrift texts are kept whole. Flags, dates and RecordNr are stored exactly as passed.
Namespace Common.VB.Data.Entities
    Public Class BestellVormaske

        ''' <summary>
        ''' These are the limits for the shortened string properties. AnfrageAnschreiben,
        ''' AnfrageSchlusstext, BestellungAnschreiben, BestellungSchlusstext and Lieferanschrift
        ''' have no such constant, and their setters do not shorten.
        ''' </summary>
        Public Const AnfrageAnschreibenSuchbegriffMaxLen As Integer = 30
        Public Const AnfrageSchlusstextSuchbegriffMaxLen As Integer = 30
        Public Const BearbNameMaxLen As Integer = 50
        Public Const BestellerMaxLen As Integer = 50
        ''' <summary>
        ''' BestellNr uses 8 here, as BestellPosition.BestellNrMaxLen does. The two constants are
        ''' separate, so changing one leaves the other as it is.
        ''' </summary>
        Public Const BestellNrMaxLen As Integer = 8
        Public Const BestellungAnschreibenSuchbegriffMaxLen As Integer = 30
        Public Const BestellungSchlusstextSuchbegriffMaxLen As Integer = 30
        Public Const BezeichnungMaxLen As Integer = 255
        Public Const ErfNameMaxLen As Integer = 50
        Public Const PrjLagNrMaxLen As Integer = 9
        ''' <summary>
        ''' StandardLieferant allows 7 characters, the same figure as
        ''' BestellLieferant.LieferantNrMaxLen, but again as an independent constant.
        ''' </summary>
        Public Const StandardLieferantMaxLen As Integer = 7
        Public Const SuchbegriffMaxLen As Integer = 50

        ''' <summary>
        ''' All strings start as empty text, the dates as Nothing and RecordNr as 0.
        ''' </summary>
        Private _Anfrage As Boolean = False
        Private _AnfrageAnschreiben As String = ""
        Private _AnfrageAnschreibenSuchbegriff As String = ""

        Private _AnfrageSchlusstext As String = ""
        Private _AnfrageSchlusstextSuchbegriff As String = ""

        Private _BearbDatum As Date? = Nothing
        Private _BearbName As String = ""
        Private _Besteller As String = ""
        Private _BestellNr As String = ""
        Private _BestellungAnschreiben As String = ""
        Private _BestellungAnschreibenSuchbegriff As String = ""

        Private _BestellungSchlusstext As String = ""
        Private _BestellungSchlusstextSuchbegriff As String = ""


        Private _Bezeichnung As String = ""

        Private _ErfDatum As Date? = Nothing
        Private _ErfName As String = ""

        Private _Lieferanschrift As String = ""
        Private _Liefertermin As Date? = Nothing
        Private _PrjLagNr As String = ""
        Private _RecordNr As Integer = 0
        Private _StandardLieferant As String = ""
        Private _Suchbegriff As String = ""

        Public Property Anfrage As Boolean
            Get
                Return _Anfrage
            End Get
            Set(value As Boolean)
                ' The value is stored directly, with no change check and no event, so a binding is
                ' not told about updates to this object.
                _Anfrage = value
            End Set
        End Property

        Public Property AnfrageAnschreiben As String
            Get
                Return _AnfrageAnschreiben
            End Get
            Set(value As String)
                ' Only Nothing is replaced, and text of any length is kept.
                _AnfrageAnschreiben = If(value, "")
            End Set
        End Property

        Public Property AnfrageAnschreibenSuchbegriff As String
            Get
                Return _AnfrageAnschreibenSuchbegriff
            End Get
            Set(value As String)
                ' Nothing becomes empty text, and Left keeps at most 30 characters, so a
                ' 40-character term loses its last 10.
                _AnfrageAnschreibenSuchbegriff = Left(If(value, ""), AnfrageAnschreibenSuchbegriffMaxLen)
            End Set
        End Property
        Public Property AnfrageSchlusstext As String
            Get
                Return _AnfrageSchlusstext
            End Get
            Set(value As String)
                _AnfrageSchlusstext = If(value, "")
            End Set
        End Property

        Public Property AnfrageSchlusstextSuchbegriff As String
            Get
                Return _AnfrageSchlusstextSuchbegriff
            End Get
            Set(value As String)
                _AnfrageSchlusstextSuchbegriff = Left(If(value, ""), AnfrageSchlusstextSuchbegriffMaxLen)
            End Set
        End Property

        Public Property BearbDatum As Date?
            Get
                Return _BearbDatum
            End Get
            Set(value As Date?)
                ' Any Date? value, including Nothing, is accepted. Nothing here sets BearbDatum or
                ' ErfDatum automatically when other properties change.
                _BearbDatum = value
            End Set
        End Property

        Public Property BearbName As String
            Get
                Return _BearbName
            End Get
            Set(value As String)
                ' The limit is 50. A shorter name is kept whole, and a longer one is cut to its
                ' first 50 characters.
                _BearbName = Left(If(value, ""), BearbNameMaxLen)
            End Set
        End Property

        Public Property Besteller As String
            Get
                Return _Besteller
            End Get
            Set(value As String)
                _Besteller = Left(If(value, ""), BestellerMaxLen)
            End Set
        End Property

        Public Property BestellNr As String
            Get
                Return _BestellNr
            End Get
            Set(value As String)
                _BestellNr = Left(If(value, ""), BestellNrMaxLen)
            End Set
        End Property

        Public Property BestellungAnschreiben As String
            Get
                Return _BestellungAnschreiben
            End Get
            Set(value As String)
                _BestellungAnschreiben = If(value, "")
            End Set
        End Property

        Public Property BestellungAnschreibenSuchbegriff As String
            Get
                Return _BestellungAnschreibenSuchbegriff
            End Get
            Set(value As String)
                _BestellungAnschreibenSuchbegriff = Left(If(value, ""), BestellungAnschreibenSuchbegriffMaxLen)
            End Set
        End Property

        Public Property BestellungSchlusstext As String
            Get
                Return _BestellungSchlusstext
            End Get
            Set(value As String)
                _BestellungSchlusstext = If(value, "")
            End Set
        End Property

        Public Property BestellungSchlusstextSuchbegriff As String
            Get
                Return _BestellungSchlusstextSuchbegriff
            End Get
            Set(value As String)
                _BestellungSchlusstextSuchbegriff = Left(If(value, ""), BestellungSchlusstextSuchbegriffMaxLen)
            End Set
        End Property


        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                ' Bezeichnung has the largest limit, 255, so a 300-character value is stored as
                ' its first 255 characters.
                _Bezeichnung = Left(If(value, ""), BezeichnungMaxLen)
            End Set
        End Property

        Public Property ErfDatum As Date?
            Get
                Return _ErfDatum
            End Get
            Set(value As Date?)
                _ErfDatum = value
            End Set
        End Property

        Public Property ErfName As String
            Get
                Return _ErfName
            End Get
            Set(value As String)
                _ErfName = Left(If(value, ""), ErfNameMaxLen)
            End Set
        End Property

        Public Property Lieferanschrift As String
            Get
                Return _Lieferanschrift
            End Get
            Set(value As String)
                ' Lieferanschrift is kept whole, like the Anschreiben and Schlusstext texts; only
                ' Nothing is replaced.
                _Lieferanschrift = If(value, "")
            End Set
        End Property
        Public Property Liefertermin As Date?
            Get
                Return _Liefertermin
            End Get
            Set(value As Date?)
                ' The value is stored as given. No check relates Liefertermin to ErfDatum or to
                ' any LieferDatum of the positions.
                _Liefertermin = value
            End Set
        End Property
        Public Property PrjLagNr As String
            Get
                Return _PrjLagNr
            End Get
            Set(value As String)
                ' The limit is 9 characters, applied by Left after Nothing has been replaced.
                _PrjLagNr = Left(If(value, ""), PrjLagNrMaxLen)
            End Set
        End Property
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' There is no check for 0, negative or duplicate values.
                _RecordNr = value
            End Set
        End Property
        Public Property StandardLieferant As String
            Get
                Return _StandardLieferant
            End Get
            Set(value As String)
                ' The limit is 7, so setting 12345678 stores 1234567.
                _StandardLieferant = Left(If(value, ""), StandardLieferantMaxLen)
            End Set
        End Property
        Public Property Suchbegriff As String
            Get
                Return _Suchbegriff
            End Get
            Set(value As String)
                ' The limit is 50, with the same truncation as the other limited strings.
                _Suchbegriff = Left(If(value, ""), SuchbegriffMaxLen)
            End Set
        End Property
    End Class
End Namespace
