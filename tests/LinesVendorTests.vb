Imports System.Reflection

Public Class LinesVendorTests
    Inherits FormTest

    ''' <summary>
    ''' OnKeyDown is protected, so it is reached through reflection to raise the control's KeyDown
    ''' handling as a real key press would.
    ''' </summary>
    Private Sub PressKey(ByVal cTarget As Control, ByVal kKey As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cTarget, New Object() {New KeyEventArgs(kKey)})
    End Sub

    <Fact>
    Public Sub AddRowAndDelRowKeepNumbersAndTotals()
        OpenForm()
        Frm.cmdNew.PerformClick()
        Frm.BAdd1.PerformClick()
        ' A new row puts the current cell on itemcode, ready for typing.
        Assert.Equal("itemcode", Frm.DataGridView1.CurrentCell.OwningColumn.Name)
        TypeCell(0, "itemcode", "103")
        TypeCell(0, "qtyc", "1")
        Frm.BAdd1.PerformClick()
        TypeCell(1, "itemcode", "102")
        TypeCell(1, "qtyc", "1")
        Assert.Equal(2, Cell(1, "tranno"))
        Assert.Equal("8308", Frm.nnetamnt.Text)
        Frm.DataGridView1.CurrentCell = Frm.DataGridView1.Rows(0).Cells("qtyc")
        ' With the current cell in row 0, BDel1 removes that row; the total then drops by 2750
        ' (8308 to 5558).
        Frm.BDel1.PerformClick()
        Assert.Equal(1, Frm.DataGridView1.Rows.Count)
        Assert.Equal("5558", Frm.nnetamnt.Text)
        Frm.BAdd1.PerformClick()
        ' Line numbers are not reused or renumbered: the remaining row keeps 2, so the next new
        ' row gets 3.
        Assert.Equal(3, Cell(1, "tranno"))
    End Sub

    <Fact>
    Public Sub VendorHelpFillsCodeNameAndPhoneOnlyWhileEditable()
        OpenForm("PUR", "MS2600001")
        PressKey(Frm.corrcode, Keys.F2)
        ' In view mode F2 on the vendor code opens no help list.
        Assert.Empty(Seen)
        Frm.cmdNew.PerformClick()
        Answers.Enqueue("2002")
        Frm.h_corrcode.PerformClick()
        ' Seen records the help list's caption; Answers supplies the code the list returns.
        Assert.Equal("POUpdtPUR - corrcode: 4", Seen.Single())
        Assert.Equal("2002", Frm.corrcode.Text)
        Assert.Equal("Beta Supplies", Frm.prtyname.Text)
        Assert.Equal("042-5550202", Frm.telno.Text)
        Answers.Enqueue("2001")
        PressKey(Frm.corrcode, Keys.F2)
        Assert.Equal("Alpha Traders", Frm.prtyname.Text)
        Answers.Enqueue("")
        ' An empty answer leaves the vendor code already chosen.
        Frm.h_corrcode.PerformClick()
        Assert.Equal("2001", Frm.corrcode.Text)
    End Sub

    <Fact>
    Public Sub PickPOBringsTheOrdersLinesAndVendorAndLocksTheVendor()
        ' Only the fixture order MS2600001 should be offered: MS2600002 belongs to vendor 2001 and
        ' MS2600003 is closed. The cancelled line inserted next must not be brought in.
        Sql("insert into glmast(brancode,vochtype,vochno,corrcode,docstatus,iscancel) values (1,'POR','MS2600002','2001','OPEN',0),(1,'POR','MS2600003','2002','CLOSED',0)")
        Sql("insert into ictran(brancode,vochtype,vochno,tranno,itemcode,qty,iscancel) values (1,'POR','MS2600001',3,101,99,1)")
        OpenForm()
        Frm.cmdNew.PerformClick()
        Frm.corrcode.Text = "2002"
        Frm.BAdd1.PerformClick()
        TypeCell(0, "itemcode", "101")
        Answers.Enqueue("MS2600001")
        Frm.pickPOR.PerformClick()
        ' The list is built while the typed vendor is 2002, and choosing the order replaces that
        ' vendor's name from the order.
        Assert.Equal("POUpdtPUR - porno: 1", Seen.Single())
        Assert.Equal("MS2600001", Frm.porno.Text)
        Assert.Equal("Beta Supplies", Frm.prtyname.Text)
        ' The row typed by hand stays first; the two lines from the order follow, numbered 2 and
        ' 3.
        Assert.Equal(3, Frm.DataGridView1.Rows.Count)
        Assert.Equal({2.0, 102, 10, 2, 0, 10, 950, 11115}, {"tranno", "itemcode", "porqty", "qtyc", "qtyp", "qty", "rate", "netamnt"}.Select(Function(c) Cell(1, c)))
        Assert.Equal("A4 Paper Ream", Frm.DataGridView1.Rows(1).Cells("itemdesc").Value)
        Assert.Equal("MS2600001", Frm.DataGridView1.Rows(2).Cells("porno").Value)
        Assert.Equal("urgent", Frm.DataGridView1.Rows(2).Cells("itemremarks").Value)
        Assert.Equal(3, Cell(2, "tranno"))
        Assert.Equal("14250", Frm.nnetamnt.Text)
        ' Once lines come from an order, the vendor code is read-only and its help button is off.
        Assert.True(Frm.corrcode.ReadOnly And Not Frm.h_corrcode.Enabled)
    End Sub
End Class
