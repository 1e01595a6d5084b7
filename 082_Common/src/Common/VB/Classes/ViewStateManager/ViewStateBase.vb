Imports System.Windows
Imports Common.VB.Interfaces

Namespace Common.VB.Classes.ViewStateManager

    ''' <summary>   Basisklasse für alle TvViewState-Klassen   </summary>
    Public MustInherit Class ViewStateBase
        Inherits DependencyObject


#Region "Konstanten"

        ''' <summary>   Identifier für die 'ControlName'-Eigenschaft      </summary>
        Public Shared ReadOnly ControlNameProperty As DependencyProperty = _
            DependencyProperty.Register("ControlName", GetType(String), GetType(ViewStateBase),
                    New PropertyMetadata(Nothing))

        ''' <summary>   Identifier für die 'ViewName'-Eigenschaft      </summary>
        Public Shared ReadOnly ViewNameProperty As DependencyProperty = _
            DependencyProperty.Register("ViewName", GetType(String), GetType(ViewStateBase),
                    New PropertyMetadata(Nothing))

        ''' <summary>   Identifier für die 'Settings'-Eigenschaft      </summary>
        Public Shared ReadOnly SettingsProperty As DependencyProperty = _
            DependencyProperty.Register("Settings", GetType(ISettings), GetType(ViewStateBase),
                    New PropertyMetadata(Nothing))


#End Region

#Region "Properties"
        ''' <summary>   Klartextname des Control im Xaml-Code                        </summary>
        Public Property ControlName() As String
            Get
                ' Returns Nothing until a value is set, because the registered metadata default is
                ' Nothing.
                Return CType(GetValue(ControlNameProperty), String)
            End Get
            Set(value As String)
                SetValue(ControlNameProperty, value)
            End Set
        End Property

        ''' <summary>   Klartextname der View, der das Control gehört                </summary>
        Public Property ViewName() As String
            Get
                ' ViewName is the first key that derived classes such as WindowViewState pass to
                ' ReadSetting and WriteSetting.
                Return CType(GetValue(ViewNameProperty), String)
            End Get
            Set(value As String)
                SetValue(ViewNameProperty, value)
            End Set
        End Property

        ''' <summary>   Zugriff auf Einstellungen einer Anwendung                  </summary>
        Public Property Settings() As ISettings
            Get
                ' Must be set before Load or Save, which call ReadSetting and WriteSetting on it.
                Return CType(GetValue(SettingsProperty), ISettings)
            End Get
            Set(value As ISettings)
                SetValue(SettingsProperty, value)
            End Set
        End Property
#End Region

#Region "Ctor"

        ''' <summary>   Erzeugt ein neues leeres Objekt            </summary>
        Public Sub New()
            ' Leaves all three properties at Nothing, so they must be assigned through the
            ' properties before use.
            MyBase.New()
        End Sub

        ''' <summary>   Erzeugt ein neues initialisiertes Objekt   </summary>
        ''' <param name="pstrViewName">   Klartextname der View,          
        ''' der das Control gehört                                       </param>
        ''' <param name="pstrControlName">    
        ''' Klartextname des Control im Xaml-Code                        </param>
        ''' <param name="pSettings">      Zugriff auf die Einstellungen
        ''' einer Anwendung              </param>
        Public Sub New(ByVal pstrViewName As String, _
                             ByVal pstrControlName As String, _
                             ByVal pSettings As ISettings)

            ' Only ViewName is checked; ControlName and pSettings are stored as given, even when
            ' Nothing.
            If String.IsNullOrEmpty(pstrViewName) Then
                Throw New ArgumentException("ViewStateBase.New" & vbCrLf & _
                                                "Der Parameter pstrViewName darf nicht leer sein.", "pstrViewName")
            End If

            ViewName = pstrViewName
            ControlName = pstrControlName
            Settings = pSettings

        End Sub
#End Region

#Region "AccessToControls"

        ''' <summary>   Suche das Control anhand der Eigenschaft <see cref="ControlName"/> im Xaml-Code    </summary>
        ''' <param name="pParentView">  Die View, in der das Control steht                                  </param>
        ''' <returns>   Das gesuchte Control oder 'Nothing'.                                                <para/>
        ''' Das Control wird über den Namen gesucht.                                  </returns>
        Protected Function FindControl(pParentView As FrameworkElement) As FrameworkElement
            ' ControlName is a dot-separated path of names, e.g. "Panel.Grid" finds "Panel" in
            ' pParentView, then looks up "Grid" with FindName on Panel.
            Dim arControls = ControlName.Split(New Char() {"."c})
            Dim objRet As FrameworkElement = pParentView

            For Each strName As String In arControls
                ' DirectCast throws InvalidCastException when a name resolves to an object that is
                ' not a FrameworkElement; a name that is not found yields Nothing.
                objRet = DirectCast(objRet.FindName(strName), FrameworkElement)
                If objRet Is Nothing Then Exit For
            Next
            Return objRet
        End Function

#End Region

#Region "Abstract Methods"

        ''' <summary>   Lade die Werte der Steuerelemente der View                </summary>
        Public MustOverride Sub Load()

        ''' <summary>   Lade die Werte der Eigenschaften (Values) aus den Steuerelementen in die ViewState-Klasse          </summary>
        ''' <param name="pSourceView">  Die Source View in die der ViewState gemappt wird      </param>
        Public MustOverride Sub MapFromView(pSourceView As FrameworkElement)

        ''' <summary>   Lade die Werte der Steuerelemente aus der ViewState-Klasse, 
        ''' in der die Eigenschaften (Values) des Controls gespeichert sind, in das Control  </summary>
        ''' <param name="pDestView">    Die Destination View in die der ViewState gemappt wird      </param>
        Public MustOverride Sub MapToView(pDestView As FrameworkElement)

        ''' <summary>   Sichere die Werte der Steuerelemente einer View                             </summary>
        Public MustOverride Sub Save()

#End Region

    End Class
End Namespace
