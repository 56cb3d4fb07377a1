Imports System.Reflection

''' <summary>
''' Drives the purchase entry form through new and edit, access rights, grid line entry and footer
''' totals, asserting on controls and computed values.
''' </summary>
Public Class EntryTests
    Inherits FormTest

    <Fact>
    Public Sub NewClearsToNewDocumentAndEditOpensTheSavedOne()
        OpenForm("PUR", "MS2600001")
        Frm.cmdNew.PerformClick()
        Assert.Equal("**NEW**", Frm.vochno.Text)
        Assert.Equal(Today, Frm.vochdate.Value.Date)
        Assert.Equal("", Frm.corrcode.Text)
        Assert.Equal(0, Frm.DataGridView1.Rows.Count)
        ' In new mode the header and line-add controls open, while New and Next lock until Save or
        ' Revert.
        Assert.True(Frm.vochdate.Enabled And Not Frm.corrcode.ReadOnly And Frm.locadesc.Enabled And Frm.BAdd1.Enabled)
        Assert.True(Frm.cmdSav.Enabled And Frm.cmdRev.Enabled And Not Frm.cmdNew.Enabled And Not Frm.cmdNext.Enabled)
        ' Revert returns to browsing and Next moves to a saved voucher, which Edit opens with its
        ' party and two lines; the location stays locked in edit.
        Frm.cmdRev.PerformClick()
        Frm.cmdNext.PerformClick()
        Frm.cmdEdt.PerformClick()
        Assert.Equal("Alpha Traders", Frm.prtyname.Text)
        Assert.Equal(2, Frm.DataGridView1.Rows.Count)
        Assert.False(Frm.DataGridView1.ReadOnly Or Frm.corrcode.ReadOnly Or Frm.locadesc.Enabled)
        Assert.True(Frm.cmdSav.Enabled And Not Frm.cmdEdt.Enabled)
    End Sub

    <Theory>
    <InlineData("1111", 1, True)>
    <InlineData("1111", 0, False)>
    <InlineData("0001", 0, True)>
    Public Sub ButtonsFollowRightsAndConsumedStock(ByVal sRights As String, ByVal nStockCheck As Integer, ByVal bLocked As Boolean)
        sAccess = sRights
        sStockCheck = nStockCheck
        ' Records a sale drawing on the batches whose tranno is 2, which marks the voucher's stock
        ' as consumed.
        Sql("insert into icbatchtran(brancode,vochtype,vochno,itemcode,batchid,iscancel) select 1,'SAL','X1',itemcode,batchid,null from icbatchmast where tranno=2")
        OpenForm("PUR", "MS2600001")
        Assert.True(Frm.isConsumed.Visible)
        ' With the stock check on, consumed stock locks Edit and Delete. Rights 0001 lock them
        ' even with the check off, while New follows the first rights digit.
        Assert.Equal(Not bLocked, Frm.cmdEdt.Enabled)
        Assert.Equal(Not bLocked, Frm.cmdDel.Enabled)
        Assert.Equal(sRights(0) = "1", Frm.cmdNew.Enabled)
        Assert.True(Frm.cmdPrnt.Enabled)
    End Sub

    <Fact>
    Public Sub LineEntryFillsTheItemAndRecomputes()
        OpenForm()
        Frm.cmdNew.PerformClick()
        Frm.BAdd1.PerformClick()
        TypeCell(0, "qtyc", "3")
        TypeCell(0, "qtyp", "5")
        TypeCell(0, "discpct", "10")
        TypeCell(0, "itemcode", "101")
        Assert.Equal("Ball Pen Blue", Frm.DataGridView1.Rows(0).Cells("itemdesc").Value)
        Assert.Equal("BOX PCS", Frm.DataGridView1.Rows(0).Cells("pkngunit").Value & " " & Frm.measunit.Text)
        ' 3 cartons of 12 plus 5 loose give qty 41, and 41 x 12.5 = 512.5. The 10% discount of
        ' 51.25 is kept as 51. The 17% tax on 512.5 - 51 = 461.5 is 78.455, kept as 78, so the net
        ' is 461.5 + 78 = 539.5.
        Assert.Equal({12, 41, 12.5, 512.5, 51, 17, 78, 539.5}, {"packsize", "qty", "rate", "amount", "discamnt", "staxpct", "staxamnt", "netamnt"}.Select(Function(c) Cell(0, c)))
        Assert.Equal("Main Store 41", Frm.GridStock.Rows(0).Cells("StoreName").Value & " " & Val(Frm.GridStock.Rows(0).Cells("Stock").Value))
        TypeCell(0, "rate", "10")
        ' At rate 10 the amount is 410 and the discount 41; 17% of 369 = 62.73 is kept as 63,
        ' giving a net of 432.
        Assert.Equal({410, 41, 63, 432}, {"amount", "discamnt", "staxamnt", "netamnt"}.Select(Function(c) Cell(0, c)))
        TypeCell(0, "staxpct", "0")
        TypeCell(0, "qtyc", "0")
        ' With no cartons, qty falls to the 5 loose units: 50 less a 5 discount, untaxed, nets 45,
        ' which also becomes the footer total.
        Assert.Equal({5, 50, 5, 0, 45}, {"qty", "amount", "discamnt", "staxamnt", "netamnt"}.Select(Function(c) Cell(0, c)))
        Assert.Equal("45", Frm.nnetamnt.Text)
        TypeCell(0, "rate", "-1")
        Assert.Equal("Negative Rate is not allowed!", Frm.txtMessage.Text)
        Assert.Equal(50, Cell(0, "amount"))
        TypeCell(0, "itemcode", "999")
        Assert.Equal("Invalid Code, please enter a valid one!", Frm.txtMessage.Text)
        ' "?" and the help column open the item list.
        Answers.Enqueue("103")
        TypeCell(0, "itemcode", "?")
        Assert.Equal("Stapler", Frm.DataGridView1.Rows(0).Cells("itemdesc").Value)
        Answers.Enqueue("102")
        Frm.DataGridView1.CurrentCell = Frm.DataGridView1.Rows(0).Cells("h_itemcode")
        ' OnCellClick is protected, so reflection raises the click on column 2, the help column,
        ' as a mouse click would.
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm.DataGridView1, New Object() {New DataGridViewCellEventArgs(2, 0)})
        ' Picking 102 replaces the item and its rate of 950 but keeps qty 5. That gives 4750 less
        ' a 475 discount, plus 17% of 4275 = 726.75 kept as 727, for a net of 5002.
        Assert.Equal({102, 950, 5, 4750, 475, 727, 5002}, {"itemcode", "rate", "qty", "amount", "discamnt", "staxamnt", "netamnt"}.Select(Function(c) Cell(0, c)))
        Assert.Equal({"POUpdtPUR - itemcode: 3", "POUpdtPUR - itemcode: 3"}, Seen)
    End Sub

    <Fact>
    Public Sub TotalsTakeInvoiceDiscountAndCartage()
        Sql("insert into glmast(brancode,vochtype,vochno,vochdate,corrcode,locacode,cartamnt) values (1,'PUR','MS2600009','2026-12-12','2001',1,0)")
        Sql("insert into ictran(brancode,vochtype,vochno,tranno,itemcode,qty,amount,discamnt,staxamnt,netamnt) values (1,'PUR','MS2600009',1,103,4,1000,50,170,1120)")
        OpenForm("PUR", "MS2600009")
        Frm.cmdEdt.PerformClick()
        Frm.invdiscp.Text = "5"
        ' 5% of the 1120 line total is 56, leaving 1064; 200 of cartage then brings the net to
        ' 1264.
        Assert.Equal("1120", Frm.gnetamnt.Text)
        Assert.Equal("56", Frm.invdisca.Text)
        Assert.Equal("1064", Frm.tnetamnt.Text)
        Frm.cartamnt.Text = "200"
        Assert.Equal("1264", Frm.nnetamnt.Text)
        ' With no percentage, a typed discount amount stays.
        Frm.invdiscp.Text = "0"
        Frm.invdisca.Text = "100"
        Frm.cartamnt.Text = "0"
        Assert.Equal("1020", Frm.nnetamnt.Text)
    End Sub
End Class
