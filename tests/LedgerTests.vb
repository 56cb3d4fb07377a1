''' <summary>
''' Checks document numbering and ledger posting against the shared test data. ChckOEVno builds a
''' number from the location prefix, the two-digit year and a five-digit serial one above the
''' highest already stored. GenrGLLink writes a debit and a credit line to gltran for a document,
''' and RemoveGLLink deletes them; both return an empty string on success.
''' </summary>
Public Class LedgerTests
    Inherits FormTest

    <Fact>
    Public Sub NumberFollowsPrefixYearAndHighestSerial()
        ' The fixture already holds MS2600001 for branch 1 PUR, so the next serial is 00002.
        Assert.Equal("MS2600002", ChckOEVno(1, "PUR", "26", "MS"))
        Sql("insert into glmast(brancode,vochtype,vochno) values (1,'PUR','MS2600010'),(1,'PUR','MS2500099'),(2,'PUR','MS2600050')")
        ' Only rows with the same branch, type, prefix and year count: MS2600010 gives 00011,
        ' while the year-25 row and the branch-2 row are ignored.
        Assert.Equal("MS2600011", ChckOEVno(1, "PUR", "26", "MS"))
        Assert.Equal("WH2600001", ChckOEVno(1, "PUR", "26", "WH"))
        Assert.Equal("MS2600001", ChckOEVno(1, "PRT", "26", "MS"))
    End Sub

    <Theory>
    <InlineData("PUR", "1101", "2001")>
    <InlineData("PRT", "2001", "1101")>
    Public Sub LedgerLinesPostTheNetBetweenStockAndVendor(ByVal sType As String, ByVal sDebit As String, ByVal sCredit As String)
        ' Moves the fixture's PUR document to the theory's type and empties gltran, so the row
        ' counts below start from zero.
        Sql("update glmast set vochtype=@p0,invdisca=39.5 where vochtype='PUR'; update ictran set vochtype=@p0 where vochtype='PUR'; delete from gltran", sType)
        Sql("insert into ictran(brancode,vochtype,vochno,tranno,netamnt,iscancel) values (1,@p0,'MS2600001',3,1000,1)", sType)
        Assert.Equal("", GenrGLLink("1", sType, "MS2600001"))
        Dim dt As DataTable = getdata(dsnCompType, dsnCompStr, "select acctcode,dramount,cramount,vochdate from gltran order by dramount desc")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(sDebit, dt.Rows(0)!acctcode)
        Assert.Equal(6200D, CDec(dt.Rows(0)!dramount))
        Assert.Equal(sCredit, dt.Rows(1)!acctcode)
        Assert.Equal(6200D, CDec(dt.Rows(1)!cramount))
        Assert.Equal(New Date(2026, 12, 10), dt.Rows(0)!vochdate)
        ' Posting again must replace the lines rather than add to them, so the count stays at 2.
        Assert.Equal("", GenrGLLink("1", sType, "MS2600001"))
        Assert.Equal("2", Value("select count(*) from gltran"))
        Assert.Equal("", RemoveGLLink("1", sType, "MS2600001"))
        Assert.Equal("0", Value("select count(*) from gltran"))
    End Sub
End Class
