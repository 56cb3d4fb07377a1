Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

    Dim ActiInit As VariantType

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The line grid's columns, in the order PopDataGridView1 fills them.</summary>
    Private Sub SetupGridView1()
        ' The positions here must match sHeads and the value array that pickPOR_Click passes to
        ' Rows.Add, because those rows are filled by column position, not by name.
        Dim sNames() As String = {"tranno", "itemcode", "h_itemcode", "itemdesc", "packsize", "porqty", "pkngunit", "qtyc", "measunit", "qtyp",
                                  "qty", "rate", "amount", "discpct", "discamnt", "staxpct", "staxamnt", "netamnt", "porno", "itemremarks"}
        Dim sHeads() As String = {"S.No", "Item Code", "", "Description", "Pack Size", "P/O Qty", "Pkng Unit", "Cartons", "Unit", "Pieces",
                                  "Quantity", "Rate", "Amount", "Disc %", "Discount", "Tax %", "Tax", "Net Amount", "P/O No", "Remarks"}
        ' Lines come in through Add-Row, so the grid adds none of its own and Save's no-lines
        ' check counts real lines.
        DataGridView1.AllowUserToAddRows = False
        ' Clearing first means a second call rebuilds the columns rather than adding duplicates.
        DataGridView1.Columns.Clear()
        For I As Integer = 0 To sNames.Length - 1
            Dim gCol As DataGridViewColumn = New DataGridViewTextBoxColumn()
            ' h_itemcode is the only button column; it shows "?" in each row rather than a stored
            ' value.
            If sNames(I) = "h_itemcode" Then gCol = New DataGridViewButtonColumn() With {.Text = "?", .UseColumnTextForButtonValue = True, .Width = 24}
            gCol.Name = sNames(I)
            gCol.HeaderText = sHeads(I)
            DataGridView1.Columns.Add(gCol)
        Next
    End Sub

    ''' <summary>One above the highest line number in the grid.</summary>
    Private Function NextTranno() As Integer
        NextTranno = 1
        For Each gRow As DataGridViewRow In DataGridView1.Rows
            ' Gaps are not reused: line numbers 1, 4 and 2 give 5, and an empty grid gives 1.
            If Val(gRow.Cells("tranno").Value) >= NextTranno Then NextTranno = Val(gRow.Cells("tranno").Value) + 1
        Next
    End Function

    Private Sub BAdd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAdd1.Click
        ' Rows.Add returns the new row's index, and editing starts in its item code cell so the
        ' user can type the code at once.
        Dim mRow As Integer = DataGridView1.Rows.Add()
        DataGridView1.Rows(mRow).Cells("tranno").Value = NextTranno()
        DataGridView1.Focus()
        DataGridView1.CurrentCell = DataGridView1.Rows(mRow).Cells("itemcode")
        DataGridView1.BeginEdit(True)
    End Sub

    Private Sub BDel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BDel1.Click
        ' Removing a line leaves the other line numbers as they were, and the totals are then
        ' recomputed without it.
        If DataGridView1.CurrentRow Is Nothing Then Exit Sub
        DataGridView1.Rows.Remove(DataGridView1.CurrentRow)
        RefrTotal()
    End Sub

    Private Sub h_corrcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h_corrcode.Click
        ' Only while the vendor can be edited.
        If corrcode.ReadOnly Then Exit Sub
        Dim mHelpStr As String = HelpShow("corrcode", Me.Name, corrcode.Text, "corrcode", brancode.Text, "")
        ' An empty result means nothing was chosen, so the vendor code and party details stay
        ' unchanged.
        If Len(Trim(mHelpStr)) = 0 Then Exit Sub
        corrcode.Text = mHelpStr
        RefrParty()
    End Sub

    Private Sub corrcode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles corrcode.KeyDown
        ' F2 goes through the same handler, so the read-only check also applies to the key.
        If e.KeyCode = Keys.F2 Then h_corrcode_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Brings an open purchase order's uncancelled lines into the grid after the lines already
    ''' there, with its vendor; ActiForm then locks the vendor.
    ''' </summary>
    Private Sub pickPOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pickPOR.Click
        ' Picking is possible only while adding or editing.
        If AddMode < 1 Then Exit Sub
        Dim mHelpStr As String = HelpShow("porno", Me.Name, porno.Text, "porno", brancode.Text, corrcode.Text)
        If Len(Trim(mHelpStr)) = 0 Then Exit Sub
        porno.Text = mHelpStr
        ' The vendor is always replaced by the one on the chosen order's glmast record.
        corrcode.Text = getitem(dsnCompType, dsnCompStr, "select corrcode from glmast" & sYearTag & " where brancode=@p0 and vochtype='POR' and vochno=@p1", Val(brancode.Text), mHelpStr)
        RefrParty()
        mQuery = "select b.itemcode,b.itemdesc,c.packsize,c.pkngunit,c.measunit,b.qty,b.qtyc,b.qtyp,b.rate,b.amount,b.discpct,b.discamnt,"
        ' The left join keeps order lines whose item has no icitems row; their pack size and units
        ' then come through as null.
        mQuery = mQuery & "b.staxpct,b.staxamnt,b.netamnt,b.itemremarks from ictran" & sYearTag & " b left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
        mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and b.brancode=@p0 and b.vochtype='POR' and b.vochno=@p1 order by b.tranno"
        Dim tb As DataTable = getdata(dsnCompType, dsnCompStr, mQuery, Val(brancode.Text), mHelpStr)
        For Each r As DataRow In tb.Rows
            ' b.qty fills both the P/O Qty and the Quantity columns, the button column gets "",
            ' and every line carries the picked order number and a fresh line number after those
            ' already present.
            DataGridView1.Rows.Add(New Object() {NextTranno(), r!itemcode, "", r!itemdesc, r!packsize, r!qty, r!pkngunit, r!qtyc, r!measunit, r!qtyp,
                                                 r!qty, r!rate, r!amount, r!discpct, r!discamnt, r!staxpct, r!staxamnt, r!netamnt, mHelpStr, r!itemremarks})
        Next
        RefrTotal()
        ' porno is now filled, so ActiForm locks the vendor code and its lookup.
        ActiForm()
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        ' From a blank form Previous gives the last document.
        MoveReco("(@p2='' or vochno<@p2) order by vochno desc")
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' With a blank vochno, any non-empty document number is greater than the empty string, so
        ' Next goes to the lowest-numbered document.
        MoveReco("vochno>@p2 order by vochno")
    End Sub

    ''' <summary>Loads the neighbouring saved document of this branch and type; at either end nothing changes.</summary>
    Private Sub MoveReco(ByVal sWhere As String)
        TabControl1.SelectedTab = TabPage1
        ' Moving is allowed only in view mode, so an unsaved document is never replaced.
        If AddMode <> vbEmpty Then Exit Sub
        ' sWhere is appended after the branch and type filters; its order by with limit 1 picks
        ' the nearest document on one side of the trimmed current number.
        Dim mVochno As String = getitem(dsnCompType, dsnCompStr, "select vochno from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 and " & sWhere & " limit 1", Val(brancode.Text), vochtype.Text, Trim(vochno.Text))
        If Len(mVochno) = 0 Then Exit Sub
        vochno.Text = mVochno
        InitReco()
    End Sub

    Private Sub cmdRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRev.Click
        ' Unsaved input is dropped and the document shows as stored; a new one leaves a blank form.
        TabControl1.SelectedTab = TabPage1
        If vochno.Text = "**NEW**" Then vochno.Text = ""
        AddMode = vbEmpty
        InitReco()
    End Sub

    Private Sub cmdPrvw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw.Click
        ' Preview passes 1 to RefrPrnt; Print below passes 0.
        RefrPrnt(1)
    End Sub

    Private Sub cmdPrnt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrnt.Click
        RefrPrnt(0)
    End Sub
End Class
