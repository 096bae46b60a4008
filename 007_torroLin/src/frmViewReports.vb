''' <summary>
''' Shows an HTML report (the GIS report of the project form) in a browser control.
''' </summary>
Public Class frmViewReports
    Inherits System.Windows.Forms.Form

    Friend WithEvents webBrowser As System.Windows.Forms.WebBrowser

    Public Sub New()
        webBrowser = New System.Windows.Forms.WebBrowser()
        webBrowser.Dock = DockStyle.Fill
        Me.Controls.Add(webBrowser)
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "LSPC GIS Report"
    End Sub
End Class
