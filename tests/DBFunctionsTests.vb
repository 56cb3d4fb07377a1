''' <summary>
''' Checks the database helpers against MariaDB. SQL Server top and isnull are rewritten so they run
''' there, and failures come back as an error message from exec_sql or as an empty table from
''' getdata rather than as an exception.
''' </summary>
Public Class DBFunctionsTests
    Inherits FormTest

    <Fact>
    Public Sub SqlServerTopAndIsnullRunOnMariaDB()
        Assert.Equal("103", Value("select top 1 itemcode from icitems order by itemcode desc"))
        ' Item 999 is absent, so only the union's second branch yields a row, and isnull(null,'-')
        ' gives '-'.
        Assert.Equal("-", Value("select top 1 isnull(pkngunit,'-') from icitems where itemcode=999 union all select isnull(null,'-')"))
        ' Each statement of a batch gets its own limit; quoted text is left as written.
        Sql("update icitems set itemdesc='select top 2 isnull(x)' where itemcode=101; insert into icitembrands select top 1 9,isnull(null,'B') from icitems")
        Assert.Equal("select top 2 isnull(x)", Value("select itemdesc from icitems where itemcode=101"))
        Assert.Equal("B", Value("select group_concat(branddesc) from icitembrands where brandcode=9"))
    End Sub

    <Fact>
    Public Sub ErrorsComeBackAsMessageOrEmptyTable()
        Assert.Contains("nosuchtable", exec_sql(dsnCompType, dsnCompStr, "update nosuchtable set x=1"))
        Assert.Equal(0, getdata(dsnCompType, dsnCompStr, "select * from nosuchtable").Rows.Count)
        ' The failure is also shown in a message box, whose text the dialog timer records in Seen.
        Assert.Contains(Seen, Function(s) s.Contains("nosuchtable"))
        Assert.Equal("", Value("select itemcode from icitems where itemcode=999"))
        Assert.True(check_tranexist(dsnCompType, dsnCompStr, "glmast", "vochtype='POR'"))
        Assert.False(check_tranexist(dsnCompType, dsnCompStr, "glmast", "vochtype='PRT'"))
    End Sub
End Class
