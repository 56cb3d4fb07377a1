''' <summary>
''' Checks the branch switch and the three close commands of the purchase form. With two branches
''' the switch opens a branch pick list: Esc keeps branch 1, while picking 2 reloads the form for
''' that branch, where Next stays on its single voucher. Each close item disposes the form.
''' </summary>
Public Class BranchCloseTests
    Inherits FormTest

    <Fact>
    Public Sub SwitchBranchShowsAndReadsThePickedBranch()
        snoofbranches = 2
        Sql("insert into glbranch values (2,'City Branch',0); insert into glmast(brancode,vochtype,vochno,corrcode) values (2,'PUR','CB2600001','2001')")
        OpenForm()
        Assert.True(Frm.cmdSwBranch.Visible)
        Answers.Enqueue("")
        Frm.cmdSwBranch.PerformClick()
        Assert.Equal("1", Frm.brancode.Text)
        Answers.Enqueue("2")
        Frm.cmdSwBranch.PerformClick()
        Assert.Equal({"POUpdtPUR - brancode: 2", "POUpdtPUR - brancode: 2"}, Seen)
        Assert.Equal("2", Frm.brancode.Text)
        Frm.cmdNext.PerformClick()
        Assert.Equal("CB2600001", Frm.vochno.Text)
        Frm.cmdNext.PerformClick()
        Assert.Equal("CB2600001", Frm.vochno.Text)
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub CloseAndExitCloseTheForm(ByVal iItem As Integer)
        OpenForm()
        Dim tItems() As ToolStripItem = {Frm.cmdExt, Frm.ExitToolStripMenuItem, Frm.ExitToolStripMenuItem2}
        tItems(iItem).PerformClick()
        Assert.True(Frm.IsDisposed)
    End Sub
End Class
