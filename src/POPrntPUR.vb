Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The purchase receipt report. Its parameters, by position: company name, invoice discount %,
''' invoice discount amount.
''' </summary>
Public Class POPrntPUR
    Inherits ReportClass

    Public Sub New()
        ParameterNames = New String() {"Company", "Invoice discount %", "Invoice discount"}
    End Sub
End Class
