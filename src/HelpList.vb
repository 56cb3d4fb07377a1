Imports System.Text.RegularExpressions

''' <summary>
''' A pick list: a filter box over the rows of a query. Enter or a double-click picks the current
''' row, whose first column comes back through sHelpSele and sHelpText; Esc closes with nothing.
''' </summary>
Public Class HelpList
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtFilter As New TextBox With {.Dock = DockStyle.Top}
    Friend WithEvents GridList As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Protected mQuery As String
    Protected mValues() As Object
    Private mCurrent As String

    Public Sub New(ByVal sTitle As String, ByVal sQuery As String, ByVal sCurrent As String, ByVal ParamArray values() As Object)
        Text = sTitle
        mQuery = sQuery
        mCurrent = Trim(sCurrent)
        mValues = values
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(GridList)
        Controls.Add(txtFilter)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        GridList.DataSource = getdata(dsnCompType, dsnCompStr, mQuery, mValues).DefaultView
        GridList.AutoResizeColumns()
        ' The row of the current code, when there is one, starts selected.
        For Each mRow As DataGridViewRow In GridList.Rows
            If mRow.Cells(0).Value.ToString() = mCurrent Then GridList.CurrentCell = mRow.Cells(0)
        Next
        ActiveControl = txtFilter
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>Keeps the rows that hold the filter text in any column.</summary>
    Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
        Dim dv As DataView = GridList.DataSource
        Dim sLike As String = " like '%" & Regex.Replace(txtFilter.Text, "[\[\]*%]", "[$0]").Replace("'", "''") & "%'"
        Dim sFilter As String = ""
        For Each mCol As DataColumn In dv.Table.Columns
            sFilter = sFilter & IIf(sFilter = "", "", " or ") & "convert([" & mCol.ColumnName & "],'System.String')" & sLike
        Next
        dv.RowFilter = sFilter
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            Pick()
            Return True
        End If
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub GridList_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridList.CellDoubleClick
        Pick()
    End Sub

    Private Sub Pick()
        If GridList.CurrentRow Is Nothing Then Exit Sub
        sHelpText = GridList.CurrentRow.Cells(0).Value.ToString()
        sHelpSele = True
        Close()
    End Sub
End Class
