' Keeps process-wide application settings in shared properties, so every caller in the process
' reads and writes the same values. Most of these properties pass straight through to
' CommonPlanBZP.Classes.GlobalSettings, so a value written here is also seen through that class
' and the other way round. The company object, the passed-in client number and the executable path
' are kept in this class's own shared fields instead. The splash image name and the two scan
' letters are fixed values.
Option Explicit On
Option Strict On

Imports System.Management

Namespace Classes
Public Class ApplicationWinControl
   Public Const BarCodeScan_Kennung_Gerät As String = "G"
   Public Const BarCodeScan_Kennung_Sammeleinlagerung As String = "S"
   ''' <summary>
   ''' Empty until the first EXEPath read fills it, then reused for later reads.
   ''' </summary>
   Private Shared _EXEPath As String
   Private Shared _Firma As DataObjects.Firma

   ''' <summary>
   ''' Holds 0 until a caller assigns it; the setter stores any integer without checks.
   ''' </summary>
   Private Shared _UebergebeneMandantenNr As Integer

   Public Shared Property AppName() As String
      Get
         Return CommonPlanBZP.Classes.GlobalSettings.AppName
      End Get
      Set(ByVal Value As String)
         CommonPlanBZP.Classes.GlobalSettings.AppName = Value
      End Set
   End Property
   ''' <summary>
   ''' This class offers no setter for it, so the value is whatever GlobalSettings currently holds.
   ''' </summary>
   Public Shared ReadOnly Property ConnectionString_SQLClient() As String
      Get
         Return CommonPlanBZP.Classes.GlobalSettings.ConnectionString_SQLClient
      End Get
   End Property
   Public Shared Property DataAccess() As Common.VB.Classes.DataAccess
      Get
         Return CommonPlanBZP.Classes.GlobalSettings.DataAccess
      End Get
      Set(ByVal Value As Common.VB.Classes.DataAccess)
         CommonPlanBZP.Classes.GlobalSettings.DataAccess = Value
      End Set
   End Property
   Public Shared ReadOnly Property EXEPath() As String
      Get
         ' An empty string counts the same as Nothing, so the directory is read again until a
         ' non-empty path has been cached.
         If String.IsNullOrEmpty(_EXEPath) Then
            _EXEPath = My.Application.Info.DirectoryPath
         End If

         Return _EXEPath
      End Get
   End Property
   Public Shared Property Firma() As DataObjects.Firma
      Get
         Return _Firma
      End Get
      Set(ByVal value As DataObjects.Firma)
         _Firma = value
      End Set
   End Property
   ''' <summary>
   ''' Only a file name with no directory is returned; the caller has to resolve where the file
   ''' lives.
   ''' </summary>
   Public Shared ReadOnly Property SplashImage() As String
      Get
         Return "SplashScreen_2025.bmp"
      End Get
   End Property

   Public Shared Property UebergebeneMandantenNr() As Integer
      Get
         Return _UebergebeneMandantenNr
      End Get
      Set(nvZahl As Integer)
         _UebergebeneMandantenNr = nvZahl
      End Set
   End Property
   ''' <summary>
   ''' Maps to GlobalSettings.AppPathServer, which has a different name from this property.
   ''' </summary>
   Public Shared Property WinControlPathServer() As String
      Get
         Return CommonPlanBZP.Classes.GlobalSettings.AppPathServer
      End Get
      Set(ByVal Value As String)
         CommonPlanBZP.Classes.GlobalSettings.AppPathServer = Value
      End Set
   End Property
   Public Shared Property VelvelorPathServer() As String
      Get
         Return CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer
      End Get
      Set(ByVal Value As String)
         CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer = Value
      End Set
   End Property
End Class
End Namespace
