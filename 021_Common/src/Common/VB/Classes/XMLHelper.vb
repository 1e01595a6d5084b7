' Converts single values into text that can be written into XML. ToXMLString chooses a conversion
' by the runtime type of the value. Strings are checked with IsNonXMLString and rebuilt by
' DelNonXMLChars only when they hold a character XML cannot carry. Date, boolean, numeric, Guid
' and TimeSpan values go through the matching XmlConvert.ToString overload. All members are Shared
' and keep no state.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml
Imports System.Text

Namespace Common.VB.Classes
Public Class XMLHelper

#Region "Classlevel members"
	''' <summary>
	''' Day-first pattern used for DateTime values unless the caller passes another format to
	''' ToXMLString.
	''' </summary>
	Public Const DefaultDateTimeFormat As String = "dd.MM.yyyy HH:mm:ss"
#End Region 'Classlevel members

#Region "Methods"
	''' <summary>
	''' Keeps each character that XmlConvert.IsXmlChar accepts and drops the rest, so "A" &amp;
	''' ChrW(1) &amp; "B" becomes "AB"; Nothing stays Nothing.
	''' </summary>
	Private Shared Function DelNonXMLChars(pstrInString As String) As String
		If IsNothing(pstrInString) Then
			Return Nothing
		End If

		Dim resultStringBuilder As New StringBuilder
		For i As Integer = 0 To pstrInString.Length - 1
			Dim cInString As Char = pstrInString(i)
			If XmlConvert.IsXmlChar(cInString) Then
				resultStringBuilder.Append(cInString)
			End If
		Next
		Return resultStringBuilder.ToString
	End Function
    ''' <summary>
    ''' Returns True at the first rejected character; Nothing and empty strings count as clean, so
    ''' no copy is made for them.
    ''' </summary>
    Private Shared Function IsNonXMLString(pstrInString As String) As Boolean
		If IsNothing(pstrInString) Then
			Return False
		End If

		For i As Integer = 0 To pstrInString.Length - 1
			If Not XmlConvert.IsXmlChar(pstrInString(i)) Then
				Return True
			End If
		Next
		Return False
	End Function
	Public Shared Function ToXMLString(pValue As Object,
									   Optional pstrDateTimeFormat As String = DefaultDateTimeFormat) As String

		' Nothing and unlisted types both yield an empty string, so a caller cannot tell them
		' apart from an empty input string.
		If IsNothing(pValue) Then
			Return String.Empty
		End If

		' Cases are tested top to bottom and the first match returns. A boxed nullable arrives as
		' its underlying type or as Nothing, so the plain type test already covers it.
		Select Case True
			Case TypeOf pValue Is String
				Dim strValue As String = CStr(pValue)
				If IsNonXMLString(strValue) Then
					strValue = DelNonXMLChars(strValue)
				End If
				Return strValue
			Case TypeOf pValue Is DateTime, TypeOf pValue Is DateTime?
				' Only DateTime uses the format argument; the other types use XmlConvert's fixed
				' representations.
				Return XmlConvert.ToString(CDate(pValue), pstrDateTimeFormat)
			Case TypeOf pValue Is Boolean, TypeOf pValue Is Boolean?
				Return XmlConvert.ToString(CBool(pValue))
			Case TypeOf pValue Is Byte, TypeOf pValue Is Byte?
				Return XmlConvert.ToString(CByte(pValue))
			Case TypeOf pValue Is Char, TypeOf pValue Is Char?
				Return XmlConvert.ToString(CChar(pValue))
			Case TypeOf pValue Is DateTimeOffset, TypeOf pValue Is DateTimeOffset?
				Return XmlConvert.ToString(CType(pValue, DateTimeOffset))
			Case TypeOf pValue Is Decimal, TypeOf pValue Is Decimal?
				Return XmlConvert.ToString(CDec(pValue))
			Case TypeOf pValue Is Double, TypeOf pValue Is Double?
				Return XmlConvert.ToString(CDbl(pValue))
			Case TypeOf pValue Is Guid, TypeOf pValue Is Guid?
				Return XmlConvert.ToString(CType(pValue, Guid))
			Case TypeOf pValue Is Short, TypeOf pValue Is Short?
				Return XmlConvert.ToString(CShort(pValue))
			Case TypeOf pValue Is Integer, TypeOf pValue Is Integer?
				Return XmlConvert.ToString(CInt(pValue))
			Case TypeOf pValue Is Long, TypeOf pValue Is Long?
				Return XmlConvert.ToString(CLng(pValue))
			Case TypeOf pValue Is SByte, TypeOf pValue Is SByte?
				Return XmlConvert.ToString(CSByte(pValue))
			Case TypeOf pValue Is Single, TypeOf pValue Is Single?
				Return XmlConvert.ToString(CSng(pValue))
			Case TypeOf pValue Is TimeSpan, TypeOf pValue Is TimeSpan?
				Return XmlConvert.ToString(CType(pValue, TimeSpan))
			Case TypeOf pValue Is UShort, TypeOf pValue Is UShort?
				Return XmlConvert.ToString(CUShort(pValue))
			Case TypeOf pValue Is UInteger, TypeOf pValue Is UInteger?
				Return XmlConvert.ToString(CUInt(pValue))
			Case TypeOf pValue Is ULong, TypeOf pValue Is ULong?
				Return XmlConvert.ToString(CULng(pValue))
			Case Else
				Return String.Empty
		End Select
	End Function
#End Region 'Methods
End Class 'XMLHelper
End Namespace
