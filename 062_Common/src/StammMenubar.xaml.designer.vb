Partial Public Class StammMenubar
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents radtolMainMenu As Global.Telerik.Windows.Controls.RadToolBar

    Friend WithEvents btnPositionEdit As Global.System.Windows.Controls.Button

    Friend WithEvents btnPositionDelete As Global.System.Windows.Controls.Button

    Friend WithEvents btnPositionInsert As Global.System.Windows.Controls.Button

    Friend WithEvents btnExit As Global.System.Windows.Controls.Button
End Class
