namespace Calvario.IDSWrapper;

partial class MainForm
{
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        webViewWindow = new Microsoft.Web.WebView2.WinForms.WebView2();
        ((System.ComponentModel.ISupportInitialize)webViewWindow).BeginInit();
        SuspendLayout();
        // 
        // webViewWindow
        // 
        webViewWindow.AllowExternalDrop = true;
        webViewWindow.CreationProperties = null;
        webViewWindow.DefaultBackgroundColor = System.Drawing.Color.White;
        webViewWindow.Dock = System.Windows.Forms.DockStyle.Fill;
        webViewWindow.Location = new System.Drawing.Point(0, 0);
        webViewWindow.Name = "webViewWindow";
        webViewWindow.Size = new System.Drawing.Size(1484, 761);
        webViewWindow.TabIndex = 0;
        webViewWindow.ZoomFactor = 1D;
        // 
        // MainForm
        // 
        AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        AutoSize = true;
        ClientSize = new System.Drawing.Size(1484, 761);
        Controls.Add(webViewWindow);
        Name = "MainForm";
        Text = "IDS";
        ((System.ComponentModel.ISupportInitialize)webViewWindow).EndInit();
        ResumeLayout(false);
    }

    #endregion

    private Microsoft.Web.WebView2.WinForms.WebView2 webViewWindow;
}
