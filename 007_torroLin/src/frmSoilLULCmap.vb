''' <summary>
''' The soil and land use map of the project form: a grid of the map table.
''' </summary>
Public Class frmSoilLULCmap
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgvMap As System.Windows.Forms.DataGridView

    Public Sub New()
        dgvMap = New System.Windows.Forms.DataGridView()
        dgvMap.Dock = DockStyle.Fill
        Me.Controls.Add(dgvMap)
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Text = "Soil/Land Use Map"
    End Sub
End Class
