' Shows one voucher header from glmast, chosen by branch, voucher type and voucher number, along
' with its party name and phone from glaccts, its location and its amounts, and a label that
' appears when the voucher's item batches turn up in live batch transactions. Load sets the title,
' access flags and location list, and fills the voucher number from the linked document or leaves
' it blank. InitReco then sets CurRec, and RefrForm clears or fills the fields from that flag.
' AddMode and CurRec hold the state the methods share; vbEmpty is 0 and vbNull is 1. Pressing
' Enter on most input controls moves focus as Tab does.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO

Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents brancode As System.Windows.Forms.TextBox
    Friend WithEvents vochdate As System.Windows.Forms.DateTimePicker
    Friend WithEvents vochtype As System.Windows.Forms.TextBox
    Friend WithEvents vochno As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents refno As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents remarks As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents tqty As TextBox
    Friend WithEvents tstaxamnt As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents invdisca As TextBox
    Friend WithEvents gnetamnt As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents pickPOR As Button
    Friend WithEvents txtporno As Label
    Friend WithEvents porno As TextBox
    Friend WithEvents cmdPrvw As ToolStripButton
    Friend WithEvents locaprefix As TextBox
    Friend WithEvents locacode As TextBox
    Friend WithEvents txtsunitdesc As Label
    Friend WithEvents locadesc As ComboBox
    Friend WithEvents cmdPrnt As ToolStripButton
    Friend WithEvents isConsumed As Label

    ''' <summary>
    ''' Sends a Tab and reports the key as handled when Enter is pressed on one of the listed
    ''' control types, so Enter walks the focus through the fields. Every other key goes to the base
    ''' handler.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim keyCode As Keys
        ProcessCmdKey = False
        ' For key messages, WParam holds the virtual key code without modifier bits, so
        ' Shift+Enter also counts as Enter here.
        keyCode = msg.WParam.ToInt32

        Select Case keyCode
            Case Keys.Enter
                ' Each test compares the exact runtime type name in upper case. A control derived
                ' from one of these types has a different name and gets the base handling.
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "NumericUpDown".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True
                End If
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "TextBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "RadioButton".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "DateTimePicker".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "ComboBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "Checkbox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If

                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "TabControl".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                End If
                ' On a SplitContainer the base handler is skipped and False is returned, so the
                ' Enter key goes on to the control's own processing.
                If Me.ActiveControl.GetType().Name.Trim.ToUpper = "Splitcontainer".ToUpper Then

                Else
                    Return MyBase.ProcessCmdKey(msg, keyData)
                End If

            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)

        End Select


        ' Only reached from the SplitContainer case, and returns False.
        Return ProcessCmdKey
    End Function
    ' *************************************************************************
    '   Procedure Name  : POUpdtPUR_Load
    '
    '   Purpose         : To Execute frm POUpdtPUR_Load
    '
    '   Parameter       : sender 
    '                   : e 
    ' *************************************************************************
    Private Sub POUpdtPUR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sExecutable As String
        Dim sAppLastWrite As String = ""
        ' The title shows the last-write time of this assembly's dll in sComponentPath. If the
        ' file is missing, the title ends with "Rel. " and nothing after it.
        sExecutable = Me.GetType().Assembly.GetName().Name

        sExecutable = sExecutable + ".dll"

        If File.Exists(sComponentPath + "\" + sExecutable) Then
            sAppLastWrite = File.GetLastWriteTime(sComponentPath + "\" + sExecutable)
        End If
        Me.Text = sMenudesc + " @ " + sCompName + " (" + sUserId + ")" + " Rel. " + sAppLastWrite
        ' Mid is 1-based, so each character of sAccess is one permission. For example, "1101"
        ' allows add, edit and print but not delete.
        AlowAdd = Mid(sAccess, 1, 1) = "1"
        AlowEdt = Mid(sAccess, 2, 1) = "1"
        AlowDel = Mid(sAccess, 3, 1) = "1"
        AlowPrnt = Mid(sAccess, 4, 1) = "1"
        ' vbEmpty (0) in AddMode means browse mode, and in CurRec it means no stored record is
        ' loaded.
        ActiInit = vbEmpty : CurRec = vbEmpty : AddMode = vbEmpty
        vochtype.Text = sFormpara
        ' Today's date is formatted with sDTDefaultFMT and parsed back, so mCurrDate keeps only
        ' the parts that format holds.
        mCurrDate = CDate(Format(DateTime.Now, sDTDefaultFMT))
        KeyPreview = True
        cmdSwBranch.Visible = snoofbranches > 1
        brancode.Text = sBranCode
        BindLocations()
        CurRec = vbEmpty : AddMode = vbEmpty

        ' A linked document number opens that voucher on TabPage1. Without one, RefrRows blanks
        ' the number, which leaves the form empty.
        If Len(Trim(sLinkDoc)) <> 0 Then
            TabControl1.SelectedTab = TabPage1
            brancode.Text = sBranCode
            vochno.Text = sLinkDoc
        Else
            brancode.Text = sBranCode
            RefrRows()

        End If

        AddMode = vbEmpty

        ' Runs last, after the location list is bound and the voucher number is set, because
        ' InitReco reads both.
        InitReco()
    End Sub
    ''' <summary>
    ''' Lists the locations in the combo and selects the first one if any exist, then copies its
    ''' code into locacode.
    ''' </summary>
    Private Sub BindLocations()

        Dim dt As DataTable = GetLocations()
        locadesc.DisplayMember = "locadesc"
        locadesc.ValueMember = "locacode"
        locadesc.DataSource = dt.DefaultView
        If dt.Rows.Count >= 1 Then
            locadesc.SelectedIndex = 0
        End If
        ' Any error while copying the selected value is ignored, and locacode keeps its earlier
        ' text.
        On Error Resume Next
        locacode.Text = locadesc.SelectedValue
        On Error GoTo 0
    End Sub
    Private Sub RefrRows()

        vochno.Text = ""

    End Sub

    ''' <summary>
    ''' Escapes text for a quoted SQL literal by doubling backslashes and single quotes. For
    ''' example, O'Brien becomes O''Brien and a\b becomes a\\b. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub InitReco()
        ' Only browse mode looks up the record. The flags are reset first so that a voucher that
        ' is not found is shown as cleared.
        If AddMode = vbEmpty Then
            CurRec = vbEmpty : AddMode = vbEmpty


            If Len(Trim(vochno.Text)) <> 0 Then
                mQuery = "Select vochtype,vochno,vochdate From glmast" + sYearTag + " where brancode=" & Val(brancode.Text) & " and vochtype='" & EscapeSqlText(vochtype.Text) & "' and vochno='" & EscapeSqlText(vochno.Text) & "' "

                Dim dbMst As DataTable
                dbMst = DBFunctions.getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)

                ' A matching row sets CurRec to vbNull (1), and RefrForm then loads the header
                ' instead of clearing.
                If dbMst.Rows.Count >= 1 Then
                    CurRec = vbNull
                End If
            End If

        End If
        RefrForm()

        ' RefrForm has to run first so that ActiForm sees the final record state.
        ActiForm()
    End Sub
    ''' <summary>
    ''' Looks up the account in corrcode for this branch and fills the party name and phone. If no
    ''' row is found, or a column is null, the field keeps its current text.
    ''' </summary>
    Private Sub RefrParty()
        mQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & EscapeSqlText(corrcode.Text) & "' "
        Dim dbAcct As DataTable = DBFunctions.getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If dbAcct.Rows.Count >= 1 Then
            If IsDBNull(dbAcct.Rows(0)("acctdesc")) Then

            Else
                prtyname.Text = dbAcct.Rows(0)("acctdesc")
            End If
            If IsDBNull(dbAcct.Rows(0)("telno")) Then

            Else
                telno.Text = dbAcct.Rows(0)("telno")
            End If
        End If
    End Sub
    Private Sub RefrForm()

        ' Fields are cleared in browse mode, or in add mode when no record is loaded. When adding,
        ' CurRec is 0, so the loading branch below is only reached in browse mode with CurRec at
        ' 1.
        If AddMode = vbEmpty Or (AddMode = vbNull And CurRec = vbEmpty) Then

            isCancel.Visible = False

            txtMessage.Text = ""
            corrcode.Text = ""
            prtyname.Text = ""
            telno.Text = ""
            remarks.Text = ""
            refno.Text = ""
            tamount.Text = 0
            tamount.Text = 0

            tdiscamnt.Text = 0
            invdiscp.Text = 0
            invdisca.Text = 0
            cartamnt.Text = 0
            tstaxamnt.Text = 0
            porno.Text = ""

            ' In add mode the number becomes the **NEW** marker and the date becomes today. In
            ' browse mode with no record, the fields stay cleared.
            If CurRec <= 0 Then
                If AddMode = vbNull Then
                    vochno.Text = "**NEW**"
                    vochdate.Value = CDate(Format(mCurrDate, sDTDefaultFMT))
                End If

            Else

                If Len(Trim(vochno.Text)) <> 0 Then

                    mQuery = "Select * from glmast" & sYearTag & " where brancode=" & Val(brancode.Text) & " and "
                    mQuery = mQuery & "vochtype='" & EscapeSqlText(vochtype.Text) & "' and vochno='" & EscapeSqlText(vochno.Text) & "' "
                    Dim dbMst As DataTable = DBFunctions.getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                    If dbMst.Rows.Count >= 1 Then

                        If IsDBNull(dbMst.Rows(0)("isCancel")) Then
                            isCancel.Visible = False
                        Else
                            ' The cancelled marker shows only when iscancel is above 0, so 0 or a
                            ' negative value hides it.
                            isCancel.Visible = IIf(Val(dbMst.Rows(0)("iscancel")) <= 0, False, True)
                        End If


                        If IsDBNull(dbMst.Rows(0)("vochdate")) Then

                        Else
                            vochdate.Value = CDate(Format(dbMst.Rows(0)("vochdate"), sDTDefaultFMT))
                        End If

                        If IsDBNull(dbMst.Rows(0)("corrcode")) Then
                            corrcode.Text = ""
                        Else
                            corrcode.Text = dbMst.Rows(0)("corrcode")
                        End If
                        If IsDBNull(dbMst.Rows(0)("refno")) Then
                            refno.Text = ""
                        Else
                            refno.Text = dbMst.Rows(0)("refno")
                        End If


                        If IsDBNull(dbMst.Rows(0)("remarks")) Then
                            remarks.Text = ""
                        Else
                            remarks.Text = dbMst.Rows(0)("remarks")
                        End If

                        If IsDBNull(dbMst.Rows(0)("cartamnt")) Then
                            cartamnt.Text = 0
                        Else
                            cartamnt.Text = Val(dbMst.Rows(0)("cartamnt"))
                        End If

                        ' A null discount leaves the 0 that was set during clearing.
                        If IsDBNull(dbMst.Rows(0)("invdisca")) Then
                        Else
                            invdisca.Text = Val(dbMst.Rows(0)("invdisca"))
                        End If

                        If IsDBNull(dbMst.Rows(0)("invdiscp")) Then
                        Else
                            invdiscp.Text = Val(dbMst.Rows(0)("invdiscp"))
                        End If
                        ' IIf evaluates both of its arguments. Reading a null column returns
                        ' DBNull without raising an error, so porno gets an empty string.
                        porno.Text = IIf(IsDBNull(dbMst.Rows(0)("porno")), "", dbMst.Rows(0)("porno"))

                        ' A null location is shown as 0, and the combo then keeps its current
                        ' selection.
                        If IsDBNull(dbMst.Rows(0)("locacode")) Then
                            locacode.Text = 0
                        Else
                            locacode.Text = dbMst.Rows(0)("locacode")
                        End If
                        If IsDBNull(dbMst.Rows(0)("locaprefix")) Then
                            locaprefix.Text = ""
                        Else
                            locaprefix.Text = dbMst.Rows(0)("locaprefix")
                        End If


                        If Val(locacode.Text) > 0 Then

                            locadesc.SelectedValue = Val(locacode.Text)

                        End If


                    End If
                End If
            End If

        End If
        ' Runs in every mode, after corrcode has been filled or cleared.
        RefrParty()
        isConsumed.Visible = False

        ' Counts non-cancelled rows in icbatchtran whose item and batch match a non-cancelled
        ' ictran line of this voucher. Lines with null iscancel count as live.
        mQuery = "select count(*) as cnt from icbatchtran a "
        mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and "
        mQuery = mQuery + "exists(select 1 from ictran x where (x.iscancel is null or x.iscancel<=0) and x.brancode=" & Val(brancode.Text) & " "
        mQuery = mQuery + "and x.vochtype='" & EscapeSqlText(Trim(vochtype.Text)) & "' and x.vochno='" & EscapeSqlText(Trim(vochno.Text)) & "' and x.itemcode=a.itemcode and x.batchid=a.batchid "
        mQuery = mQuery + ") "
        Dim dt As DataTable = DBFunctions.getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            If IsDBNull(dt.Rows(0)("cnt")) Then

            Else
                ' One or more matches shows the isConsumed label. A null or zero count leaves it
                ' hidden.
                If Val(dt.Rows(0)("cnt")) >= 1 Then
                    isConsumed.Visible = True
                End If
            End If
        End If
        ' The grid is filled before the totals are recalculated.
        PopDataGridView1()

        RefrTotal()

    End Sub




End Class
