Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Common.VB.ExtensionMethods
  ''' <summary>
  ''' Methoden zur Erweiterung des Object-Typs.
  ''' </summary>
  ''' <remarks>15.02.2019 Verschoben in der Side ExteraIncludes</remarks>
  Partial Public Module ObjectExtensions
    ''' <summary>
    ''' Konvertiert alle Eigenschaften eines Objektes in ein Wörterbuch.
    ''' </summary>
    ''' <typeparam name="T">Typ des Quellobjektes</typeparam>
    ''' <param name="this">Quellobjekt</param>
    ''' <param name="bindingAttr">Flags, die das Suchverhalten der Eigenschaften steuern</param>
    ''' <returns>Wörterbuch. Der Eigenschaftsname ist der Schlüssel, der Eigenschaftswert der Wert.</returns>
    ''' <example>
    ''' <code>
    ''' Dim FreudeAnDerAnwendung = New With {.Lieblingsfarbe = "Rot", .Macintosh = 128.5, .Willkommen = True}
    ''' Dim dictionary = FreudeAnDerAnwendung.AsDictionary
    ''' </code>
    ''' </example>
    <Extension()>
    Public Function AsDictionary(Of T)(this As T,
                                       Optional bindingAttr As BindingFlags =
                                                BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public
                                      ) As Dictionary(Of String, Object)
      ' Properties come from the static type T, not from the runtime type of this. The default
      ' DeclaredOnly leaves out inherited properties. Keys ignore case, so two properties whose
      ' names differ only in case make ToDictionary throw. Indexed or write-only properties must
      ' not be included by bindingAttr.
      Return _
        (From propInfo In GetType(T).GetProperties(bindingAttr)
          Where propInfo.CanRead
          Select propInfo).ToDictionary(Function(propInfo) propInfo.Name, Function(propInfo) propInfo.GetValue(this, Nothing),
        StringComparer.InvariantCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' Setzt alle Eigenschaften eines Objektes anhand eines Wörterbuchs.
    ''' </summary>
    ''' <typeparam name="T">Typ des Quellobjektes</typeparam>
    ''' <param name="this">Quellobjekt</param>
    ''' <param name="pdicSource">Wörterbuch mit den Werten</param>
    ''' <param name="bindingAttr">Flags, die das Suchverhalten der Eigenschaften steuern</param>
    ''' <example>
    ''' <code>
    ''' Dim FreudeAnDerAnwendung = New With {.Lieblingsfarbe = "", .Macintosh = 0, .Willkommen = False}
    ''' Dim dictionary As New Dictionary(Of String, Object)
    ''' dictionary.Add("Lieblingsfarbe", "Blau")
    ''' dictionary.Add("Macintosh", 256)
    ''' dictionary.Add("Willkommen", True)
    ''' FreudeAnDerAnwendung.FromDictionary(dictionary)
    ''' </code>
    ''' </example>
    <Extension()>
    Public Sub FromDictionary(Of T)(this As T,
                                    pdicSource As Dictionary(Of String, Object),
                                    Optional bindingAttr As BindingFlags =
                                             BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public
                                   )
      ' Only writable properties of T are targets. The same DeclaredOnly default applies as in
      ' AsDictionary.
      Dim ptsoProperties = (From propInfo In GetType(T).GetProperties(bindingAttr)
                            Where propInfo.CanWrite).ToArray
      For Each pKeyvalue In pdicSource
        Dim work = pKeyvalue
        ' Names match ignoring case, so the key "macintosh" sets Macintosh. Keys without a
        ' matching property are skipped without notice.
        Dim propInfo = ptsoProperties.FirstOrDefault(Function(pi) String.Equals(pi.Name, work.Key, StringComparison.OrdinalIgnoreCase))

        If Not IsNothing(propInfo) Then
          ' A Nothing value is passed on unchanged, without any type check.
          If IsNothing(pKeyvalue.Value) Then
            propInfo.SetValue(this, pKeyvalue.Value, Nothing)
          Else
            ' A value is used only if it has the exact type, the underlying type of a Nullable
            ' property, an assignable type, or a type whose converter reports it can convert.
            ' Otherwise the property keeps its old value without notice.
            If pKeyvalue.Value.GetType Is propInfo.PropertyType OrElse
                (Not IsNothing(Nullable.GetUnderlyingType(propInfo.PropertyType)) AndAlso
                pKeyvalue.Value.GetType Is Nullable.GetUnderlyingType(propInfo.PropertyType)) OrElse
                propInfo.PropertyType.IsAssignableFrom(pKeyvalue.Value.GetType) OrElse
                TypeDescriptor.GetConverter(pKeyvalue.Value.GetType).CanConvertTo(propInfo.PropertyType) Then
              Dim value = pKeyvalue.Value
              ' Conversion runs only when the types differ, for example an Integer value for a
              ' Double property. An exact match such as 256 into an Integer is set as it is.
              If Not propInfo.PropertyType Is pKeyvalue.Value.GetType And
                  TypeDescriptor.GetConverter(pKeyvalue.Value.GetType).CanConvertTo(propInfo.PropertyType) Then
                value = Convert.ChangeType(value, propInfo.PropertyType)
              End If
              propInfo.SetValue(this, value, Nothing)
            End If
          End If
        End If
      Next
    End Sub
  End Module
End Namespace
