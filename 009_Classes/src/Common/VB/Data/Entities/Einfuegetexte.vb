' Two change-notifying record classes whose string setters turn Nothing into an empty string and
' cut the value to the column's maximum length, if it has one. Each setter compares the cleaned
' value with the stored one. It calls the inherited OnPropertyChanged with the matching name
' constant only when the value really differs. Einfuegetexte and FirmenRabatt follow the same
' pattern and share no state.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities


	Public Class Einfuegetexte
		Inherits PropertyChangedBase

#Region "Public consts"

		''' <summary>
		''' Each MaxLen constant is the number of characters a setter keeps. Each PropertyName
		''' constant is the name passed to the change notification, so a rename must keep both in
		''' step.
		''' </summary>
		Public Const ActionInDBMaxLen As Integer = 20
		Public Const ActionInDBPropertyName As String = "ActionInDB"

		Public Const DatanormSatzArtMaxLen As Integer = 1
		Public Const DatanormSatzArtPropertyName As String = "DatanormSatzArt"

		Public Const TextPropertyName As String = "Text"

		Public Const TextNrMaxLen As Integer = 13
		Public Const TextNrPropertyName As String = "TextNr"
#End Region ' Public consts

#Region "Private fields"

		Private _ActionInDB As String = ""

		Private _DatanormSatzArt As String = ""

		Private _Text As String = ""

		Private _TextNr As String = ""

#End Region ' Private fields

#Region "Public properties"

		Public Property ActionInDB As String
			Get
				Return _ActionInDB
			End Get
			Set(value As String)
				' The If turns Nothing into "", and then Left keeps at most 20 characters, so a
				' 25-character value stores only its first 20. The comparison uses the cut value,
				' so assigning a longer string whose first 20 characters match the stored ones
				' raises no notification.
				Dim strValue As String = Left(If(value, ""), ActionInDBMaxLen)
				If Not String.Equals(strValue, _ActionInDB) Then
					_ActionInDB = strValue
					OnPropertyChanged(ActionInDBPropertyName)
				End If
			End Set
		End Property

		Public Property DatanormSatzArt As String
			Get
				Return _DatanormSatzArt
			End Get
			Set(value As String)
				' With a maximum length of 1, assigning "AB" stores "A", and assigning "" or
				' Nothing stores "".
				Dim strValue As String = Left(If(value, ""), DatanormSatzArtMaxLen)
				If Not String.Equals(strValue, _DatanormSatzArt) Then
					_DatanormSatzArt = strValue
					OnPropertyChanged(DatanormSatzArtPropertyName)
				End If
			End Set
		End Property

		Public Property Text As String
			Get
				Return _Text
			End Get
			Set(value As String)
				' Text has no length constant, so it is only made non-null and is never cut.
				Dim strValue As String = If(value, "")
				If Not String.Equals(strValue, _Text) Then
					_Text = strValue
					OnPropertyChanged(TextPropertyName)
				End If
			End Set
		End Property

		Public Property TextNr As String
			Get
				Return _TextNr
			End Get
			Set(value As String)
				Dim strValue As String = Left(If(value, ""), TextNrMaxLen)
				If Not String.Equals(strValue, _TextNr) Then
					_TextNr = strValue
					OnPropertyChanged(TextNrPropertyName)
				End If
			End Set
		End Property


#End Region ' Public properties

	End Class


	Public Class FirmenRabatt
		Inherits PropertyChangedBase

#Region "Public consts"

		Public Const BezeichnungMaxLen As Integer = 255
		Public Const BezeichnungPropertyName As String = "Bezeichnung"

		Public Const GruppeMaxLen As Integer = 15
		Public Const GruppePropertyName As String = "Gruppe"

		Public Const LieferantNrMaxLen As Integer = 7
		Public Const LieferantNrPropertyName As String = "LieferantNr"

		Public Const NummerPropertyName As String = "Nummer"

		Public Const RabattPropertyName As String = "Rabatt"
#End Region ' Public consts

#Region "Private fields"

		Private _Bezeichnung As String = ""

		Private _Gruppe As String = ""

		Private _LieferantNr As String = ""

		''' <summary>
		''' The numeric fields start at 0, and their setters store any value as given.
		''' </summary>
		Private _Nummer As Integer = 0

		Private _Rabatt As Double = 0

#End Region ' Private fields

#Region "Public properties"

		Public Property Bezeichnung As String
			Get
				Return _Bezeichnung
			End Get
			Set(value As String)
				Dim strValue As String = Left(If(value, ""), BezeichnungMaxLen)
				If Not String.Equals(strValue, _Bezeichnung) Then
					_Bezeichnung = strValue
					OnPropertyChanged(BezeichnungPropertyName)
				End If
			End Set
		End Property

		Public Property Gruppe As String
			Get
				Return _Gruppe
			End Get
			Set(value As String)
				Dim strValue As String = Left(If(value, ""), GruppeMaxLen)
				If Not String.Equals(strValue, _Gruppe) Then
					_Gruppe = strValue
					OnPropertyChanged(GruppePropertyName)
				End If
			End Set
		End Property

		Public Property LieferantNr As String
			Get
				Return _LieferantNr
			End Get
			Set(value As String)
				Dim strValue As String = Left(If(value, ""), LieferantNrMaxLen)
				If Not String.Equals(strValue, _LieferantNr) Then
					_LieferantNr = strValue
					OnPropertyChanged(LieferantNrPropertyName)
				End If
			End Set
		End Property

		Public Property Nummer As Integer
			Get
				Return _Nummer
			End Get
			Set(value As Integer)
				' A notification is raised only when the new number differs, so setting the same
				' value again is silent.
				If value <> _Nummer Then
					_Nummer = value
					OnPropertyChanged(NummerPropertyName)
				End If
			End Set
		End Property

		Public Property Rabatt As Double
			Get
				Return _Rabatt
			End Get
			Set(value As Double)
				' The check uses exact Double inequality, so even a tiny rounding difference
				' counts as a change and raises a notification.
				If value <> _Rabatt Then
					_Rabatt = value
					OnPropertyChanged(RabattPropertyName)
				End If
			End Set
		End Property


#End Region ' Public properties

	End Class


End Namespace ' Common.VB.Data.Entities
