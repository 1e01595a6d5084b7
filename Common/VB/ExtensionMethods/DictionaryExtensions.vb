Imports System.Collections.Generic
Imports System.Runtime.CompilerServices

Namespace Common.VB.ExtensionMethods
  ''' <summary>
  ''' Methoden zur Erweiterung der Dictionary-Typen (WinPlaner füllt so die Mitarbeiterliste des Projektdialogs).
  ''' </summary>
  Public Module DictionaryExtensions

    ''' <summary>
    ''' Fügt alle Paare hinzu; ein schon vorhandener Schlüssel wirft wie Dictionary.Add.
    ''' </summary>
    <Extension()>
    Public Sub AddRange(Of TKey, TValue)(pDictionary As IDictionary(Of TKey, TValue), pItems As IEnumerable(Of KeyValuePair(Of TKey, TValue)))
      For Each item In pItems
        pDictionary.Add(item.Key, item.Value)
      Next
    End Sub

  End Module
End Namespace
