' Stand-in for Crystal Reports (CrystalDecisions), which cannot be had here. It holds only the
' members this project calls. A report keeps its rows and parameter values; the viewer shows them
' as plain text, and PrintReport writes the same text to <temp folder>/<report name>.txt, which
' stands in for the printer.
Imports System.IO
Imports System.Text

Namespace CrystalReports.Engine
    Public Class ReportDocument
        Inherits System.ComponentModel.Component
        ' Names shown beside the parameter values, by position.
        Protected ParameterNames As String() = {}
        Private mRows As DataTable
        Private ReadOnly mValues As New SortedDictionary(Of Integer, Object)

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            mRows = dataTable
        End Sub

        Public Sub SetParameterValue(ByVal index As Integer, ByVal value As Object)
            mValues(index) = value
        End Sub

        ''' <summary>The report as text: its name, the parameters, then a tab-separated line a row.</summary>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder(Me.GetType().Name & vbCrLf)
            For Each mValue As KeyValuePair(Of Integer, Object) In mValues
                sb.AppendLine(IIf(mValue.Key < ParameterNames.Length, ParameterNames(mValue.Key), mValue.Key) & ": " & mValue.Value)
            Next
            If mRows IsNot Nothing Then
                sb.AppendLine(String.Join(vbTab, mRows.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                For Each mRow As DataRow In mRows.Rows
                    sb.AppendLine(String.Join(vbTab, mRow.ItemArray))
                Next
            End If
            Return sb.ToString()
        End Function
    End Class

    Public Class ReportClass
        Inherits ReportDocument
    End Class
End Namespace

Namespace Windows.Forms
    Public Class CrystalReportViewer
        Inherits TextBox

        Private mSource As Object

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9)
        End Sub

        Public Property ReportSource As Object
            Get
                Return mSource
            End Get
            Set(ByVal value As Object)
                mSource = value
                Text = value.ToString()
            End Set
        End Property

        Public Sub PrintReport()
            File.WriteAllText(Path.Combine(Path.GetTempPath(), mSource.GetType().Name & ".txt"), mSource.ToString())
        End Sub
    End Class
End Namespace
