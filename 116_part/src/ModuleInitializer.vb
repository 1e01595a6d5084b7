' Registers the Syncfusion license before any Syncfusion controls are created.
Imports Syncfusion.Licensing

Friend Module ModuleInitializer
  Public Sub Initialize()
    SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")
  End Sub
End Module
