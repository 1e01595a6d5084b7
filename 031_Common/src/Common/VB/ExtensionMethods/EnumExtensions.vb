Namespace Common.VB.ExtensionMethods
  ''' <summary>
  ''' Methoden zur Erweiterung des Enum-Typs.
  ''' </summary>
  Public Module EnumExtensions

    ''' <summary>
    ''' Liefert für penuEnum die Desc- bzw der Elementraw. Keine Optionen können mitgegeben werden.
    ''' </summary>
    ''' <param name="penuEnum">Enum-Element, dessen String-Äquivalenz abgefragt werden soll. </param>
    ''' <returns></returns>
    ''' <remarks>
    '''    Mit dem Befehl .ToString&lt;Enum-Element&gt; kann das Element gefunden werden. Dies ist allerdings noch nicht für das gesamte Enum möglich.
    '''    Mit dieser Funktion kann jetzt für JEDES Enum einer Enum-Liste die Desc oder auch der reine Elementname ausgelesen werden:
    '''  Um die Funktion anwenden zu können muss das Enum-Element die Description der "System.ComponentModel"-Klasse tragen.
    '''  Definition einer  Enum-Liste:
    '''  Public Enum mydocumentEnum
    '''   <ComponentModel.Description("ASPX Web Formular")> _
    '''   Aspx_Web_Formular
    '''   <ComponentModel.Description("Internet Dokument")> _
    '''   Internet_Dokument
    '''   <ComponentModel.Description("Midi Audio Datei")> _
    '''   Midi_Audio_Datei
    '''  End Enum
    '''
    ''' Verwendung in einer Combobox:
    ''' Private Sub InitBindingMDEnum(ByVal ptrCBox As eu.CBox)
    '''   Dim pobjEnumSourceList = [Enum].GetValues(GetType(MDIEnumerations.mydocumentEnum))
    '''   For Each Item In pobjEnumSourceList
    '''     ptrCBox.Add(Enum.ToString(Item), CType(Item, MDIEnumerations.mydocumentEnum).ToString)
    '''   Next
    ''' End Sub
    '''
    ''' Funktionsaufruf, bspw. um das Enum MAIL_TYPE in eine Combobox einzutragen:
    ''' Private Sub InitBinding(ByVal ptrCBox As eu.CBox)
    '''   Dim pobjEnumSourceList = [Enum].GetValues(GetType(Enumerations.MAIL_TYPE))
    '''   For Each Item In pobjEnumSourceList
    '''     ptrCBox.Add(Enumerations.MAIL_TYPE.GetEnumDescription(Item), Convert.ToInt32(Item))
    '''   Next
    ''' End Sub
    ''' </remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetEnumDescription(ByVal penuEnum As [Enum]) As String
      ' The enum value's name is used to look up its field, so penuEnum must be exactly one
      ' declared member; a combined or undeclared value has no such field. Inherited attributes
      ' are not searched. Only the first Description is used, and without one the member name is
      ' returned, for example "Aspx_Web_Formular".
      Dim pobjAttribute() As ComponentModel.DescriptionAttribute

      'Den "Desc"-String aus dem System.ComponentModel Namespace ziehen und in pobjAttribute routen
      pobjAttribute = DirectCast(penuEnum.GetType().GetField(penuEnum.ToString()).GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())

      'Falls das Array leer ist return den Elementnamen, ansonsten Element(0) des Arrays. Nimmt also nur das 1. Item
      Return If(pobjAttribute.Length > 0, pobjAttribute(0).Description, penuEnum.ToString())
    End Function
  End Module
End Namespace
