''' <summary>
''' Shared constants for layout defaults, an empty RTF document and the label for an empty search
''' term.
''' </summary>
Public Class GlobalConsts
    ' XSÜ-153, XSÜ-1176
    Public Const DefaultPageWidth As Double = 180
    Public Const DefaultMarginLeft As Double = 5
    Public Const DefaultMarginRight As Double = 5
    ''' <summary>
    ''' A complete RTF document whose body is one empty paragraph, giving a blank value where RTF
    ''' content is expected.
    ''' </summary>
    Public Const Empty_RTFText As String = "{\rtf1\ansi\ansicpg1252\uc1\deff0{\fonttbl{\f0\fnil\fcharset0\fprq2 Arial;}{\f1\fswiss\fcharset0\fprq2 Arial;}{\f2\froman\fcharset2\fprq2 Symbol;}}{\colortbl;}{\stylesheet{\s0\itap0\nowidctlpar\f0\fs24 [Normal];}{\*\cs10\additive Default Paragraph Font;}}{\*\generator TX_RTF32 18.0.541.501;}\paperw10206\paperh15840\margl283\margt1440\margr283\margb1440\deftab1134\widowctrl\lytexcttp\formshade\sectd\headery720\footery720\pgwsxn12240\pghsxn15840\marglsxn150\margtsxn1440\margrsxn2700\margbsxn1440\pgbrdropt32\pard\itap0\nowidctlpar\plain\f1\fs20\par }"
    ''' <summary>
    ''' RTFText.SuchbegriffAnzeige shows this in place of an empty or missing search term.
    ''' </summary>
    Public Const Empty_SearchTerm As String = "[Leerer Suchbegr.]"
End Class
