''' <summary>
''' Checks that saving stops with a message at each validation and that cancelling marks a document
''' cancelled in every table or changes nothing. Counts returns the row counts of glmast, ictran,
''' icbatchmast and gltran as one string, so comparing it before and after proves that a refused
''' save wrote nothing. Seen collects every message shown, and Answers feeds the replies to
''' confirmation prompts.
''' </summary>
Public Class SaveCancelTests
    Inherits FormTest

    Private Function Counts() As String
        Return Value("select concat((select count(*) from glmast),'/',(select count(*) from ictran),'/',(select count(*) from icbatchmast),'/',(select count(*) from gltran))")
    End Function

    <Fact>
    Public Sub SaveStopsAtEachCheckAndAtTheTrialDate()
        Dim sBefore As String = Counts()
        OpenForm()
        Frm.cmdNew.PerformClick()
        Frm.corrcode.Text = "2001"
        Frm.cmdSav.PerformClick()
        Frm.BAdd1.PerformClick()
        TypeCell(0, "itemcode", "101")
        TypeCell(0, "qtyc", "1")
        Frm.corrcode.Text = ""
        ' Each save from here on gets past one more check: first there were no lines, now the
        ' vendor is blank, next the location has no prefix, and last the trial-date check stops
        ' it.
        Frm.cmdSav.PerformClick()
        Frm.corrcode.Text = "2001"
        Sql("update icloca set locaprefix='' where locacode=2")
        Frm.locadesc.SelectedIndex = 1
        Frm.cmdSav.PerformClick()
        Frm.locadesc.SelectedIndex = 0
        Frm.cmdSav.PerformClick()
        Assert.Equal({"No Child Transactions exist, save will not process further", "Invalid Party Code, Document cannot be Saved!",
                      "Invalid Location Prefix Selected, Document cannot be Saved!", "Trial Period has been expired -- Contact Admin"}, Seen)
        ' A refused save leaves the form on the unsaved new document with Save still enabled.
        Assert.Equal("**NEW**", Frm.vochno.Text)
        Assert.True(Frm.cmdSav.Enabled)
        Assert.Equal(sBefore, Counts())
    End Sub

    <Fact>
    Public Sub SaveRefusesAMissingStore()
        ' With every location cancelled, no store can be found for the document.
        Sql("update icloca set iscancel=1")
        OpenForm()
        Frm.cmdNew.PerformClick()
        Frm.corrcode.Text = "2001"
        Frm.BAdd1.PerformClick()
        TypeCell(0, "itemcode", "101")
        Frm.cmdSav.PerformClick()
        Assert.Equal("Invalid Location / Store Selected, Document cannot be Saved!", Seen.Single())
    End Sub

    <Fact>
    Public Sub CancelMarksTheDocumentCancelledEverywhereAfterYes()
        ' Adds one live batch line for the document, so the cancellation can be seen to reach
        ' icbatchtran.
        Sql("insert into icbatchtran(brancode,vochtype,vochno,itemcode,batchid,iscancel) values (1,'PUR','MS2600001',101,'b',0)")
        OpenForm("PUR", "MS2600001")
        Answers.Enqueue(DialogResult.No)
        Frm.cmdDel.PerformClick()
        ' Answering No changes nothing: no cancel flags are set and both ledger lines remain.
        Assert.Equal("0/0/0/0/0/2", Value("select concat((select sum(iscancel) from ictran),'/',(select sum(iscancel) from gltran),'/',(select sum(iscancel) from glmast),'/',(select sum(iscancel) from icbatchmast),'/',(select sum(iscancel) from icbatchtran),'/',(select count(*) from gltran))"))
        Assert.Equal("MS2600001", Frm.vochno.Text)
        Answers.Enqueue(DialogResult.Yes)
        Frm.cmdDel.PerformClick()
        ' The expected message text must match the form's wording exactly, spelling included.
        Assert.Equal({"Are You Sure, Cancel this document ?", "Are You Sure, Cancel this document ?", "Document Cancelled Seccessfully!"}, Seen)
        ' After Yes, both item lines, the header, both batch masters and the batch line are
        ' flagged, the cancelling user and date are stored, and the ledger lines are deleted.
        Assert.Equal("2/1/1/2/1/0", Value("select concat((select sum(iscancel) from ictran where vochtype='PUR'),'/',(select sum(iscancel) from glmast where vochtype='PUR'),'/',(select count(*) from glmast where cancuser='tester' and cancdate like '____/__/__ __:__'),'/',(select sum(iscancel) from icbatchmast),'/',(select sum(iscancel) from icbatchtran),'/',(select count(*) from gltran))"))
        ' cancdate is stored as text in yyyy/MM/dd HH:mm form and must fall within the last two
        ' minutes.
        Assert.InRange(Date.ParseExact(Value("select cancdate from glmast where vochtype='PUR'"), "yyyy/MM/dd HH:mm", Nothing), Now.AddMinutes(-2), Now)
        Assert.Equal("", Frm.vochno.Text)
        Assert.Equal(0, Frm.DataGridView1.Rows.Count)
    End Sub

    <Fact>
    Public Sub CancelChangesNothingWhenAnUpdateFails()
        OpenForm("PUR", "MS2600001")
        ' Renaming the table makes the batch update fail partway through the cancellation.
        Sql("rename table icbatchtran to icbatchtran_gone")
        Answers.Enqueue(DialogResult.Yes)
        Frm.cmdDel.PerformClick()
        Sql("rename table icbatchtran_gone to icbatchtran")
        Assert.StartsWith("Cancellation Failed", Seen.Last())
        ' The updates must be undone together: no cancel flags are set and both ledger lines stay
        ' live.
        Assert.Equal("0/0/0/2", Value("select concat((select sum(iscancel) from ictran),'/',(select sum(iscancel) from glmast),'/',(select sum(iscancel) from icbatchmast),'/',(select count(*) from gltran where iscancel=0))"))
        Assert.Equal("MS2600001", Frm.vochno.Text)
    End Sub
End Class
