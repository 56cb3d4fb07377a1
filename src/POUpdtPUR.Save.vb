Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports MySql.Data.MySqlClient

Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the voucher on screen as a header row in glmast plus line rows in ictran. First it
    ''' refreshes party and store details, recalculates totals and runs the checks. It then inserts
    ''' the header if it is missing and updates it, swaps the old lines for the grid lines, and
    ''' rebuilds the batch rows. GenrGLLink runs last. Each write runs only while mErrMessage is
    ''' empty, and any failure shows a message and exits at that step.
    ''' </summary>
    Private Sub cmdsav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSav.Click
        ' The saved store code always follows the locadesc list selection, not whatever was last
        ' typed into locacode.
        locacode.Text = locadesc.SelectedValue
        locaprefix.Text = getitem(dsnCompType, dsnCompStr, "select top 1 isnull(locaprefix,'') as locaprefix from icloca where isnull(iscancel,0)<=0 and locacode=" & Val(locacode.Text) & "")
        ' Party name and phone are reloaded from the account table for this branch and party code.
        ' When no row matches, the fields keep their current text.
        mQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & EscSqlText(corrcode.Text) & "' "
        Dim dtPrtyData As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtPrtyData.Rows.Count >= 1 Then
            ' A null column leaves the textbox as it is, so a blank in the account table never
            ' clears a typed value.
            If IsDBNull(dtPrtyData.Rows(0)!acctdesc) Then
            Else
                prtyname.Text = dtPrtyData.Rows(0)!acctdesc
            End If
            If IsDBNull(dtPrtyData.Rows(0)!telno) Then
            Else
                telno.Text = dtPrtyData.Rows(0)!telno
            End If
        End If
        ' Totals are rebuilt from the grid before any check. This way cartamnt, invdisca and
        ' invdiscp are saved as they match the current lines, and invdisca is recomputed whenever
        ' invdiscp is non-zero.
        RefrTotal()
        ' Each check runs only while misErrors is still 0, so the user sees at most one message:
        ' the first failing rule in this order.
        misErrors = 0
        If misErrors <= 0 And IsDBNull(vochdate.Value) Then
            MsgBox("Date not properly entered!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors <= 0 And DataGridView1.Rows.Count <= 0 Then
            MsgBox("No Child Transactions exist, save will not process further", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors <= 0 And Len(Trim(corrcode.Text)) <= 0 Then
            MsgBox("Invalid Party Code, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors <= 0 And Val(locacode.Text) <= 0 Then
            MsgBox("Invalid Location / Store Selected, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors <= 0 And Len(Trim(locaprefix.Text)) <= 0 Then
            MsgBox("Invalid Location Prefix Selected, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        ' On any failed check focus returns to the date field and nothing has been written yet.
        If (misErrors > 0) Then
            vochdate.Focus()
            Exit Sub
        End If
        If misErrors <= 0 Then
            If Len(Trim(sSystChck)) > 0 Then
                ' Format returns a string, so this is a text comparison against sSystChck. It
                ' orders correctly only when both strings use the same sortable sdtqueryiso
                ' layout.
                If Format(vochdate.Value, sdtqueryiso) >= sSystChck Then
                    MsgBox("Trial Period has been expired -- Contact Admin",
                           MsgBoxStyle.OkOnly, "WARNING")
                    misErrors = misErrors + 1
                End If
            End If
        End If
        If misErrors > 0 Then
            Exit Sub
        End If
        ' The message box and error state are cleared so that earlier text cannot stop the writes
        ' that follow.
        txtMessage.Text = ""
        misErrors = 0
        mErrMessage = ""
        ' A blank number or the "**NEW**" marker gets a fresh number from ChckOEVno. It uses the
        ' branch, voucher type, two-digit year of the voucher date and the store prefix.
        If Len(Trim(vochno.Text)) <= 0 Or vochno.Text = "**NEW**" Then
            vochno.Text = ChckOEVno(Val(brancode.Text), vochtype.Text, Format(vochdate.Value, "yy"), Trim(locaprefix.Text))
        End If
        ' Branch, type and number form the key used by every statement below. The header is
        ' inserted only when no row has this key, so re-saving a voucher keeps its original entry
        ' user and date.
        mQuery = "brancode=" & Val(brancode.Text) & " and  vochtype='" & EscSqlText(Trim(vochtype.Text)) & "' "
        mQuery = mQuery & "and vochno='" & EscSqlText(Trim(vochno.Text)) & "' "
        If check_tranexist(dsnCompType, dsnCompStr, "glmast" & sYearTag, mQuery) = True Then
        Else
            mQuery = "Insert Into glmast" & sYearTag & "(brancode,vochtype,vochno,"
            mQuery = mQuery & "iscancel,cancuser,cancdate,entruser,entrdate,docstatus) "
            mQuery = mQuery & "Values(" & Val(brancode.Text) & ",'" & EscSqlText(vochtype.Text) & "',"
            mQuery = mQuery & "'" & EscSqlText(Trim(vochno.Text)) & "',"
            mQuery = mQuery & "0,'','','" & sUserId & "','" & Format(Now, "yyyyMMdd HH:mm") & "','OPEN'"
            mQuery = mQuery & ")"
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <= 0 Then
                ' vbNull is the VariantType constant for Null, whose value is 1, not a null
                ' reference.
                CurRec = vbNull
            Else
                ' An insert failure shows the full statement along with the error before leaving.
                MsgBox(mQuery & " - " & mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        ' The PO reference is cut to its first 200 characters. For example, a 250-character entry
        ' keeps characters 1 to 200.
        If Len(Trim(porno.Text)) > 200 Then
            porno.Text = Mid(Trim(porno.Text), 1, 200)
        End If
        ' Free-text fields have single quotes removed rather than doubled, so O'Neil is stored as
        ' ONeil, while key fields go through EscSqlText. corrdesc and prtyname both take the party
        ' name. Resetting iscancel and the cancel fields makes a save reinstate a cancelled
        ' voucher.
        If Len(Trim(mErrMessage)) <= 0 Then
            mQuery = "Update glmast" & sYearTag & " Set "
            mQuery = mQuery & "vochdate='" & Format(vochdate.Value, "yyyy/MM/dd") & "',"
            mQuery = mQuery & "locacode=" & Val(locacode.Text) & ","
            mQuery = mQuery & "locadesc='" & EscSqlText(Trim(locadesc.Text)) & "',"
            mQuery = mQuery & "locaprefix='" & EscSqlText(locaprefix.Text) & "',"
            mQuery = mQuery & "porno='" & Trim(Replace(porno.Text, "'", "")) & "',"
            mQuery = mQuery & "refno='" & Trim(Replace(refno.Text, "'", "")) & "',"
            mQuery = mQuery & "corrcode='" & EscSqlText(corrcode.Text) & "',"
            mQuery = mQuery & "corrdesc='" & Trim(Replace(prtyname.Text, "'", "")) & "',"
            mQuery = mQuery & "prtyname='" & Trim(Replace(prtyname.Text, "'", "")) & "',"
            mQuery = mQuery & "telno='" & Trim(Replace(telno.Text, "'", "")) & "',"
            mQuery = mQuery & "cartamnt=" & Val(cartamnt.Text) & ","
            mQuery = mQuery & "invdisca=" & Val(invdisca.Text) & ","
            mQuery = mQuery & "invdiscp=" & Val(invdiscp.Text) & ","
            mQuery = mQuery & "remarks='" & Trim(Replace(remarks.Text, "'", "")) & "',"
            mQuery = mQuery & "iscancel=0,cancuser='',cancdate=null,"
            mQuery = mQuery & "updtuser='" & sUserId & "',"
            mQuery = mQuery & "updtdate='" & Format(Now, "yyyy/MM/dd HH:mm") & "' where "
            mQuery = mQuery & "brancode=" & Val(brancode.Text) & " and vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        If Len(Trim(mErrMessage)) <= 0 Then
            mQuery = "update ictran" & sYearTag & " set iscancel=1 where brancode=" & Val(brancode.Text) & " and vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        Dim sSql As String = ""
        If Len(Trim(mErrMessage)) <= 0 Then
            mtranno = 0
            ' Rows with a null or zero item code or quantity are skipped through SkipData. Val
            ' turns non-numeric text into 0, so such rows are skipped as well.
            For mRow As Integer = 0 To DataGridView1.Rows.Count - 1
                If IsDBNull(DataGridView1.Rows(mRow).Cells("itemcode").Value) Then GoTo SkipData
                If Val(DataGridView1.Rows(mRow).Cells("itemcode").Value) = 0 Then GoTo SkipData
                If IsDBNull(DataGridView1.Rows(mRow).Cells("qty").Value) Then GoTo SkipData
                If Val(DataGridView1.Rows(mRow).Cells("qty").Value) = 0 Then GoTo SkipData

                Dim cItemCode As Double = 0
                Dim cQty As Double = 0
                Dim cRate As Double = 0
                Dim cAmnt As Double = 0

                If IsDBNull(DataGridView1.Rows(mRow).Cells("itemcode").Value) Then
                Else
                    cItemCode = Val(DataGridView1.Rows(mRow).Cells("itemcode").Value)
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("QTY").Value) Then
                Else
                    cQty = Val(DataGridView1.Rows(mRow).Cells("QTY").Value)
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("netamnt").Value) Then
                Else
                    cAmnt = Val(DataGridView1.Rows(mRow).Cells("netamnt").Value)
                End If
                ' The cost rate is the line's net amount over its quantity. The amount is rounded
                ' to 2 places and the quantity to 3 before dividing, and the result to 4. For
                ' example, 1000 / 3 gives 333.3333.
                cRate = calcDiv(Math.Round(cAmnt, 2), Math.Round(cQty, 3))
                cRate = Math.Round(cRate, 4)
                ' Each line keeps the tranno held in its grid row, and a null cell gives 0. Lines
                ' are not renumbered here.
                mtranno = 0
                If IsDBNull(DataGridView1.Rows(mRow).Cells("tranno").Value) Then
                Else
                    mtranno = Val(DataGridView1.Rows(mRow).Cells("tranno").Value)
                End If
                Dim mbatchID As String = Trim(Str(cItemCode)) & "_" & Trim(brancode.Text) & "_" & Trim(locacode.Text) & "_"
                mbatchID = mbatchID & Format(Now, "yyyyMMddhhmmss") & "_"
                mbatchID = mbatchID & Trim(vochtype.Text) & Trim(vochno.Text) & "_"
                mbatchID = mbatchID & Trim(Str(mtranno))
                ' Values are appended below in exactly this column order, so adding or moving a
                ' column means changing both lists together.
                sSql = sSql & "Insert Into ictran" & sYearTag & "(brancode,vochtype,vochno,tranno,"
                sSql = sSql & "vochdate,locacode,itemcode,itemdesc,"
                sSql = sSql & "porqty,qty,qtyc,qtyp,rate,amount,"
                sSql = sSql & "discpct,discamnt,staxpct,staxamnt,netamnt,"
                sSql = sSql & "calccost,costqty,costrate,costamnt,"
                sSql = sSql & "stcktran,drcrtype,drcrsign,"
                sSql = sSql & "drqty,dramount,crqty,cramount,"
                sSql = sSql & "porno,itemremarks,batchid,"
                sSql = sSql & "iscancel) "
                sSql = sSql & "Values(" & Val(brancode.Text) & ",'" & EscSqlText(vochtype.Text) & "','" & EscSqlText(vochno.Text) & "',"
                sSql = sSql & mtranno & ","
                sSql = sSql & "'" & Format(vochdate.Value, "yyyy/MM/dd") & "',"
                sSql = sSql & "" & Val(locacode.Text) & ","
                If IsDBNull(DataGridView1.Rows(mRow).Cells("itemcode").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("itemcode").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("itemdesc").Value) Then
                    sSql = sSql & "'',"
                Else
                    ' Quotes in the description are doubled inline, the same as EscSqlText does.
                    sSql = sSql & "'" & Replace(Trim(DataGridView1.Rows(mRow).Cells("itemdesc").Value), "'", "''") & "',"
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("porqty").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("porqty").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("qty").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("qty").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("qtyc").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("qtyc").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("qtyp").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("qtyp").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("rate").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("rate").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("amount").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("amount").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("discpct").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("discpct").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("discamnt").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("discamnt").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("staxpct").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("staxpct").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("staxamnt").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("staxamnt").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("netamnt").Value) Then
                    sSql = sSql & "0,"
                Else
                    sSql = sSql & "" & Val(DataGridView1.Rows(mRow).Cells("netamnt").Value) & ","
                End If
                ' calccost and stcktran are both set to 1, and the cost columns take the derived
                ' qty, rate and net amount. ShowStock counts only stcktran=1 rows, so each saved
                ' line affects the displayed stock.
                sSql = sSql & "1,"
                sSql = sSql & "" & cQty & ","
                sSql = sSql & "" & cRate & ","
                sSql = sSql & "" & cAmnt & ","
                sSql = sSql & "1,"
                ' PRT vouchers post as credits with sign -1 and fill crqty/cramount. Every other
                ' type posts a debit with sign +1. For example, qty 5 on a PRT adds 5 × -1 = -5 to
                ' the stock sum in ShowStock.
                If vochtype.Text = "PRT" Then
                    sSql = sSql & "'C',"
                    sSql = sSql & "-1,"
                    sSql = sSql & "0,0,"
                    sSql = sSql & "" & cQty & ","
                    sSql = sSql & "" & cAmnt & ","
                Else
                    sSql = sSql & "'D',"
                    sSql = sSql & "1,"
                    sSql = sSql & "" & cQty & ","
                    sSql = sSql & "" & cAmnt & ","
                    sSql = sSql & "0,0,"
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("porno").Value) Then
                    sSql = sSql & "'',"
                Else
                    sSql = sSql & "'" & EscSqlText(Trim(DataGridView1.Rows(mRow).Cells("porno").Value)) & "',"
                End If
                If IsDBNull(DataGridView1.Rows(mRow).Cells("itemremarks").Value) Then
                    sSql = sSql & "'',"
                Else
                    sSql = sSql & "'" & Replace(Trim(DataGridView1.Rows(mRow).Cells("itemremarks").Value), "'", "''") & "',"
                End If
                sSql = sSql & "'" & EscSqlText(Trim(mbatchID)) & "',"
                ' Each statement ends with a semicolon so that the batch string holds several
                ' INSERTs back to back.
                sSql = sSql & "0);"
SkipData:
            Next
        End If
        ' When every grid row was skipped, nothing is inserted. The delete below still removes the
        ' flagged old lines, which leaves the voucher with no lines.
        If Len(Trim(mErrMessage)) <= 0 And Len(Trim(sSql)) > 0 Then
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, sSql)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        If Len(Trim(mErrMessage)) <= 0 Then
            mQuery = "Delete From ictran" & sYearTag & " Where iscancel=1 and brancode=" & Val(brancode.Text) & " and "
            mQuery = mQuery & "vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        '---Saving Batch Transaction
        If Len(Trim(mErrMessage)) <= 0 Then
            ' This repeats the outer test. Both are true at this point.
            If Len(Trim(mErrMessage)) <= 0 Then
                ' The batch rows for this voucher are flagged as cancelled. The master is then
                ' rebuilt from the live ictran lines, and finally the flagged rows are deleted.
                ' ICBatchTran is flagged and deleted here but not rebuilt by this method.
                mQuery = "Update ICBatchMast" & sYearTag & " set "
                mQuery = mQuery & "iscancel=1 Where vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) > 0 Then
                    MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Update ICBatchTran" & sYearTag & " set "
                mQuery = mQuery & "iscancel=1 Where vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) > 0 Then
                    MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If
            ' The batch quantity, rate and amount are copied from qty, costrate and costamnt of
            ' the non-cancelled lines just saved, one batch row per line.
            mQuery = "Insert Into ICBatchMast" & sYearTag & "(brancode,vochtype,vochno,vochdate,"
            mQuery = mQuery & "tranno,locacode,itemcode,batchid,batchqty,batchrate,batchamnt,iscancel) "
            mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate,"
            mQuery = mQuery & "a.tranno,a.locacode,a.itemcode,a.batchid,a.qty,a.costrate,a.costamnt,a.iscancel "
            ' The copied rows carry each line's iscancel, which is null or 0. That keeps them out
            ' of the iscancel>=1 delete that follows.
            mQuery = mQuery & "From ictran" & sYearTag & " a Where (a.iscancel is null or a.iscancel<=0) and a.brancode=" & Val(brancode.Text) & " and "
            mQuery = mQuery & "a.vochtype='" & EscSqlText(vochtype.Text) & "' and a.vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            mQuery = "delete from ICBatchMast" & sYearTag & " where iscancel>=1 and "
            mQuery = mQuery & "brancode=" & Val(brancode.Text) & " and vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            mQuery = "delete from ICBatchTran" & sYearTag & " where iscancel>=1 and "
            mQuery = mQuery & "brancode=" & Val(brancode.Text) & " and vochtype='" & EscSqlText(vochtype.Text) & "' and vochno='" & EscSqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
        ' Success or failure is judged from mErrMessage as it stands after this call. Only an
        ' empty message leads to the form reset.
        GenrGLLink(brancode.Text, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            misErrors = misErrors + 1
            txtMessage.Text = mErrMessage
            MsgBox("Saving Failed ...... " & Trim(mErrMessage))
            Exit Sub
        Else
            ' After success the voucher date is kept for the next entry and AddMode is cleared to
            ' Nothing, which is 0 for this type. The form is then reloaded through RefrForm and
            ' ActiForm.
            mCurrDate = vochdate.Value
            AddMode = Nothing
            CurRec = vbNull
            RefrForm()
            ActiForm()
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so that text stays inside one SQL string literal. For example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function EscSqlText(ByVal sValue As String) As String
        Return Replace(sValue, "'", "''")
    End Function

End Class
