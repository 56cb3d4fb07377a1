Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Set-up shared by the tests: the session values the launcher sets, the test database emptied and
''' loaded with db/sample.sql, and a timer that answers the dialogs the code opens: a message box
''' with the next queued DialogResult (OK when none is queued), recording its text in Seen; a pick
''' list with the next queued code ("" presses Esc).
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly Seen As New List(Of String)
    Protected ReadOnly Answers As New Queue(Of Object)
    Protected Frm As POUpdtPUR
    Private mTimer As Timer

    Public Sub New()
        dsnCompType = "MYSQL"
        dsnCompStr = Environment.GetEnvironmentVariable("POUPDTPUR_TEST_DB")
        sMenudesc = "Purchase Receipt" : sCompName = "Test Co" : scompnameprint = "Test Co" : sUserId = "tester"
        sAccess = "1111" : sBranCode = "1" : snoofbranches = 1 : sYearTag = "" : sStockCheck = 1
        sDTDefaultFMT = "yyyy-MM-dd" : sDtQuery = "yyyy-MM-dd" : sdtqueryiso = "yyyyMMdd"
        sSystChck = Format(Date.MinValue, sdtqueryiso)
        sComponentPath = Path.GetDirectoryName(GetType(POUpdtPUR).Assembly.Location)
        Dim sReset As String = ""
        For Each sTable In Split("glbranch glaccts glmast ictran gltran icitembrands icitems icloca icbatchmast icbatchtran")
            sReset = sReset & "delete from " & sTable & ";"
        Next
        Sql(sReset & File.ReadAllText(Path.Combine(sComponentPath, "sample.sql")))
        mTimer = New Timer With {.Interval = 30}
        AddHandler mTimer.Tick, AddressOf AnswerDialogs
        mTimer.Start()
    End Sub

    ''' <summary>Runs SQL that must succeed.</summary>
    Protected Shared Sub Sql(ByVal sSql As String, ByVal ParamArray values() As Object)
        Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, sSql, values))
    End Sub

    Protected Shared Function Value(ByVal sSql As String, ByVal ParamArray values() As Object) As String
        Return getitem(dsnCompType, dsnCompStr, sSql, values)
    End Function

    ''' <summary>Opens the form as the launcher does, for a voucher type and an optional document.</summary>
    Protected Function OpenForm(Optional ByVal sType As String = "PUR", Optional ByVal sDoc As String = "") As POUpdtPUR
        sFormpara = sType
        sLinkDoc = sDoc
        Frm = New POUpdtPUR()
        Frm.Show()
        Application.DoEvents()
        Return Frm
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each fOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If fOpen.GetType().Name = "MessageBoxForm" Then
                Seen.Add(fOpen.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(fOpen))
                fOpen.DialogResult = If(Answers.Count > 0 AndAlso TypeOf Answers.Peek() Is DialogResult, Answers.Dequeue(), DialogResult.OK)
            ElseIf TypeOf fOpen Is HelpList AndAlso fOpen.Visible Then
                Dim hList As HelpList = fOpen
                Dim sCode As String = Answers.Dequeue()
                Seen.Add(hList.Text & ": " & hList.GridList.Rows.Count)
                hList.txtFilter.Text = sCode
                For Each gRow As DataGridViewRow In hList.GridList.Rows
                    If gRow.Cells(0).Value.ToString() = sCode Then hList.GridList.CurrentCell = gRow.Cells(0)
                Next
                GetType(HelpList).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(hList, New Object() {New Message(), If(sCode = "", Keys.Escape, Keys.Enter)})
            End If
        Next
    End Sub

    ''' <summary>Ends a grid cell's edit with a typed text, as the user would.</summary>
    Protected Sub TypeCell(ByVal iRow As Integer, ByVal sColumn As String, ByVal sText As String)
        Frm.DataGridView1.CurrentCell = Frm.DataGridView1.Rows(iRow).Cells(sColumn)
        Frm.DataGridView1.BeginEdit(True)
        Frm.DataGridView1.EditingControl.Text = sText
        Frm.DataGridView1.EndEdit()
    End Sub

    Protected Function Cell(ByVal iRow As Integer, ByVal sColumn As String) As Double
        Return Val(Frm.DataGridView1.Rows(iRow).Cells(sColumn).Value)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mTimer IsNot Nothing Then mTimer.Dispose()
        For Each fOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
            fOpen.Close()
        Next
    End Sub
End Class
