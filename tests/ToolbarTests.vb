Imports System.IO

Public Class ToolbarTests
    Inherits FormTest

    ''' <summary>
    ''' Adds documents that differ from the fixture in one way each: MS2600002 is open for vendor
    ''' 2002, MS2600003 is invoiced, MS2600004 is cancelled, MS2600005 is of type PRT, and MS2600006
    ''' belongs to branch 2.
    ''' </summary>
    Private Sub AddDocuments()
        Sql("insert into glmast(brancode,vochtype,vochno,vochdate,corrcode,locacode,docstatus,iscancel) values " &
            "(1,'PUR','MS2600002','2026-12-11','2002',1,'OPEN',0),(1,'PUR','MS2600003','2026-12-12','2001',1,'INVOICED',0)," &
            "(1,'PUR','MS2600004','2026-12-12','2001',1,'OPEN',1),(1,'PRT','MS2600005','2026-12-12','2001',1,'OPEN',0)," &
            "(2,'PUR','MS2600006','2026-12-12','2001',1,'OPEN',0)")
    End Sub

    <Fact>
    Public Sub FindListsThisBranchsOpenUncancelledDocumentsOfTheTypeAndLoadsThePick()
        AddDocuments()
        OpenForm()
        Answers.Enqueue("MS2600002")
        Frm.cmdFind.PerformClick()
        ' Find offers only the fixture document and MS2600002; the invoiced, cancelled, PRT and
        ' branch-2 documents are left out.
        Assert.Equal("Find PUR - branch 1: 2", Seen.Single())
        Assert.Equal("MS2600002", Frm.vochno.Text)
        Assert.Equal("Beta Supplies", Frm.prtyname.Text)
        ' An empty answer keeps the document already loaded.
        Answers.Enqueue("")
        Frm.cmdFind.PerformClick()
        Assert.Equal("MS2600002", Frm.vochno.Text)
    End Sub

    <Fact>
    Public Sub PreviousAndNextWalkThisBranchsDocumentsOfTheType()
        AddDocuments()
        OpenForm()
        Dim sSeen As String = ""
        For Each cmdMove In {Frm.cmdNext, Frm.cmdNext, Frm.cmdNext, Frm.cmdNext, Frm.cmdNext, Frm.cmdPrev, Frm.cmdPrev, Frm.cmdPrev, Frm.cmdPrev}
            cmdMove.PerformClick()
            sSeen = sSeen & Right(Frm.vochno.Text, 1)
        Next
        ' Next moves through 1, 2, 3 and 4, then stays on 4; Prev comes back down and stays on 1.
        ' The invoiced and cancelled documents are included, while PRT and branch 2 are skipped.
        Assert.Equal("123443211", sSeen)
        Assert.True(Frm.isCancel.Visible = False And Frm.prtyname.Text = "Alpha Traders")
        Frm.vochno.Text = ""
        ' With no current number, Prev jumps to the last document of the type.
        Frm.cmdPrev.PerformClick()
        Assert.Equal("MS2600004", Frm.vochno.Text)
    End Sub

    <Fact>
    Public Sub UndoDropsUnsavedInput()
        OpenForm("PUR", "MS2600001")
        Frm.cmdEdt.PerformClick()
        Frm.corrcode.Text = "2002"
        Frm.DataGridView1.Rows.RemoveAt(0)
        ' Undo on an edited document reloads the saved vendor and lines and returns the form to
        ' view mode.
        Frm.cmdRev.PerformClick()
        Assert.Equal("2001", Frm.corrcode.Text)
        Assert.Equal(2, Frm.DataGridView1.Rows.Count)
        Assert.True(Frm.corrcode.ReadOnly And Frm.cmdEdt.Enabled And Not Frm.cmdSav.Enabled)
        Frm.cmdNew.PerformClick()
        ' Undo on an unsaved new document clears the form.
        Frm.cmdRev.PerformClick()
        Assert.Equal("", Frm.vochno.Text)
        Assert.Equal("", Frm.corrcode.Text)
        Assert.Equal(0, Frm.DataGridView1.Rows.Count)
    End Sub

    <Fact>
    Public Sub PreviewShowsTheReceiptAndPrintWritesIt()
        Dim sPrinted As String = Path.Combine(Path.GetTempPath(), "POPrntPUR.txt")
        ' The old output is deleted first, so a stale file cannot satisfy the comparison below.
        File.Delete(sPrinted)
        OpenForm("PUR", "MS2600001")
        Frm.cmdPrvw.PerformClick()
        ' The preview opens one ShowReport form, whose viewer text holds the rendered receipt.
        Dim sShown As String = Application.OpenForms.OfType(Of ShowReport).Single().CrystalReportViewer1.Text
        Assert.Contains("Company: Test Co", sShown)
        Assert.Contains("Invoice discount %: 0", sShown)
        Assert.Contains(vbTab & "Ball Pen Blue" & vbTab, sShown)
        Assert.Contains(vbTab & "Acme" & vbTab, sShown)
        Assert.Contains(vbTab & "Stapler" & vbTab, sShown)
        Frm.cmdPrnt.PerformClick()
        ' Print writes exactly the text shown in the preview.
        Assert.Equal(sShown, File.ReadAllText(sPrinted))
    End Sub
End Class
