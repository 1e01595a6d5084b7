' Stores per-user settings as text values in a database through EinstellungRepository. Each value
' is keyed by section and property joined with an underscore, plus the user ID given at
' construction. WriteSetting turns a String, Integer, Double or Boolean into text, and ReadSetting
' parses it back into the type the caller asks for, so both sides must use the same type for a
' key. Errors reported by the repository come back as a string and are raised as exceptions.
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Interfaces

Namespace Common.VB.Classes

	Public Class UserDBSettings
		Implements ISettings

#Region "Private members"

		Private _EinstRepo As EinstellungRepository
		Private _UserID As String

#End Region

#Region "Public properties"

		''' <summary>
		''' Gets the name of the database.
		''' </summary>
		''' <value>
		''' The name of the database.
		''' </value>
		Public ReadOnly Property DBName() As String
			Get
				Return _EinstRepo.DBName
			End Get
		End Property


		Private ReadOnly Property EinstRepo() As EinstellungRepository
			Get
				Return _EinstRepo
			End Get
		End Property

		Public ReadOnly Property UserID() As String
			Get
				Return _UserID
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new UserDBSettings object.
		''' </summary>
		''' <param name="pDA">Database connection.</param>
		''' <param name="pstrDBName">Path to database.</param>
		''' <param name="pstrUserID">Username.</param>
		Public Sub New(ByVal pDA As DataAccess, ByVal pstrDBName As String, ByVal pstrUserID As String)

			_EinstRepo = New EinstellungRepository(pDA, pstrDBName)
			_UserID = pstrUserID

		End Sub

#End Region

		Public Function ReadSetting(pstrSection As String, pstrProperty As String, ByVal pDataType As System.Type) As Object Implements Common.VB.Interfaces.ISettings.ReadSetting

			Dim objResult As Object
			Dim strError As String = ""
			' The key joins section and property with "_": section "Main" and property "Width"
			' read the row "Main_Width" for this user.
			Dim objEinstellung As Einstellung = EinstRepo.GetByEinstellungUserID(pstrSection & "_" & pstrProperty, UserID, strError)
			If Not String.IsNullOrEmpty(strError) Then

				' Only the text before the first blank line of the repository message goes into
				' the exception, and a message without a blank line is used whole.
				Throw New Exception(If(strError.IndexOf(vbCrLf & vbCrLf) < 0, strError, Left(strError, strError.IndexOf(vbCrLf & vbCrLf))))

			End If

			' A missing row gives Nothing rather than an error, so the view-state classes keep
			' their current state when nothing is stored.
			If IsNothing(objEinstellung) Then

				objResult = Nothing

			Else

				Dim strValue As String = objEinstellung.Wert
				' Types are matched by their short Name, and a stored value that does not parse as
				' the requested type also gives Nothing.
				Select Case pDataType.Name
					Case GetType(String).Name
						objResult = strValue
					Case GetType(Integer).Name
						Dim out As Integer = 0
						If Integer.TryParse(strValue, out) Then

							objResult = out

						Else

							objResult = Nothing

						End If
					Case GetType(Double).Name
						Dim out As Double = 0R
						' Parsing uses German culture to match WriteSetting, so "1,5" reads as
						' 1.5.
						If Double.TryParse(strValue,
																 Globalization.NumberStyles.Float,
																 Globalization.CultureInfo.CreateSpecificCulture("de-DE"),
																 out) Then

							objResult = out

						Else

							objResult = Nothing

						End If
					Case GetType(Boolean).Name
						Dim out As Boolean = False
						If Boolean.TryParse(strValue, out) Then

							objResult = out

						Else

							objResult = Nothing

						End If
					Case Else
						Throw New ArgumentException("Der Datentyp " + pDataType.Name + " wird nicht von der Methode UserDBSettings.ReadSetting unterstützt", "pDataType")
				End Select

			End If
			Return objResult

		End Function

		Public Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object) Implements Common.VB.Interfaces.ISettings.WriteSetting
			Dim strValue As String = ""
			Select Case pValue.GetType.Name
				Case GetType(String).Name
					strValue = CStr(pValue)
				Case GetType(Double).Name
					' The value is written with ten fixed decimals in German format, then trailing
					' zeros and a bare comma are cut: 1.5 gives "1,5000000000" and then "1,5",
					' while 2.0 goes "2,0000000000", "2," and "2".
					strValue = (CDbl(pValue)).ToString("F10", Globalization.CultureInfo.CreateSpecificCulture("de-DE")).TrimEnd("0"c).TrimEnd(","c)
				Case GetType(Integer).Name
					strValue = (CInt(pValue)).ToString
				Case GetType(Boolean).Name
					strValue = (CBool(pValue)).ToString
				Case Else
					Throw New ArgumentException("Der Datentyp " + pValue.GetType.Name + " wird nicht von der Methode UserDBSettings.WriteSetting unterstützt", "pDataType")
			End Select
			Dim strError As String = ""
			' The value is saved under the same key and user ID that ReadSetting uses, and errors
			' are shortened the same way.
			EinstRepo.EinstellungSpeichern(pstrSection & "_" & pstrProperty, strValue, _UserID, strError)
			If Not String.IsNullOrEmpty(strError) Then

				Throw New Exception(If(strError.IndexOf(vbCrLf & vbCrLf) < 0, strError, Left(strError, strError.IndexOf(vbCrLf & vbCrLf))))

			End If
		End Sub

	End Class

End Namespace
