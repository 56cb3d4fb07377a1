''' <summary>A window with the report viewer filling it.</summary>
Public Class ShowReport
    Inherits System.Windows.Forms.Form

    Friend WithEvents CrystalReportViewer1 As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Report"
        Size = New Size(900, 600)
        Controls.Add(CrystalReportViewer1)
    End Sub
End Class
