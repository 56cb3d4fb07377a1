Imports System.IO

Public Class OpenViewTests
    Inherits FormTest

    <Fact>
    Public Sub FormOpensBlankWithTitleStoresTypeAndRights()
        ' Rights are set before the form opens because the form reads them while loading.
        sAccess = "1001"
        OpenForm("PRT")
        Dim sDllTime As String = File.GetLastWriteTime(Path.Combine(sComponentPath, "POUPDTPURIXDEFEN.dll"))
        ' The title joins the document name, company, user and the component DLL's last write
        ' time.
        Assert.Equal("Purchase Receipt @ Test Co (tester) Rel. " & sDllTime, Frm.Text)
        Assert.Equal("PRT", Frm.vochtype.Text)
        Assert.Equal("1", Frm.brancode.Text)
        Assert.Equal("", Frm.vochno.Text)
        Assert.Equal(2, Frm.locadesc.Items.Count)
        Assert.Equal("Main Store", Frm.locadesc.Text)
        Assert.False(Frm.cmdSwBranch.Visible)
        Assert.True(Frm.cmdNew.Enabled)
        Assert.False(Frm.cmdEdt.Enabled)
        Assert.False(Frm.cmdDel.Enabled)
        ' Opening shows no message or help list.
        Assert.Empty(Seen)
    End Sub

    <Fact>
    Public Sub SavedDocumentShowsHeaderVendorLinesAndTotals()
        OpenForm("PUR", "MS2600001")
        Assert.Equal("MS2600001", Frm.vochno.Text)
        Assert.Equal(New Date(2026, 12, 10), Frm.vochdate.Value)
        Assert.Equal("2001", Frm.corrcode.Text)
        Assert.Equal("Alpha Traders", Frm.prtyname.Text)
        Assert.Equal("021-5550101", Frm.telno.Text)
        Assert.Equal("Main Store", Frm.locadesc.Text)
        Assert.Equal("MS", Frm.locaprefix.Text)
        Assert.Equal(2, Frm.DataGridView1.Rows.Count)
        Assert.Equal("Ball Pen Blue", Frm.DataGridView1.Rows(0).Cells("itemdesc").Value)
        Assert.Equal(539.5, Cell(0, "netamnt"))
        Assert.Equal(275, Cell(1, "rate"))
        Assert.Equal("61", Frm.tqty.Text)
        ' Line totals give 6039.5; the net total shown is 200 higher.
        Assert.Equal("6039.5", Frm.gnetamnt.Text)
        Assert.Equal("6239.5", Frm.nnetamnt.Text)
        ' Neither flag is shown on a live, unconsumed document.
        Assert.False(Frm.isCancel.Visible)
        Assert.False(Frm.isConsumed.Visible)
        Assert.True(Frm.cmdEdt.Enabled And Frm.cmdDel.Enabled And Frm.cmdPrvw.Enabled And Frm.cmdPrnt.Enabled)
    End Sub

    <Fact>
    Public Sub CancelledDocumentIsMarkedAndLocked()
        Sql("update glmast set iscancel=1 where vochtype='PUR'")
        OpenForm("PUR", "MS2600001")
        Assert.True(Frm.isCancel.Visible)
        Assert.True(Frm.cmdNew.Enabled)
        ' A cancelled document can only be left for a new one; edit, delete, preview and print
        ' stay off.
        Assert.False(Frm.cmdEdt.Enabled Or Frm.cmdDel.Enabled Or Frm.cmdPrvw.Enabled Or Frm.cmdPrnt.Enabled)
    End Sub
End Class
