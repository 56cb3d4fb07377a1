' Handles the purchase form's view and edit modes and cancels a saved document. ActiForm reads
' AddMode and CurRec to lock or unlock fields and show the item-entry controls, then calls
' ButtRefr to set the toolbar buttons. cmdNew and cmdEdt raise AddMode to vbNull (1) before
' calling InitReco or ActiForm. cmdDel works only in view mode: it marks the document cancelled
' across several year-tagged tables inside one TransactionScope, then returns the form to view
' mode. misErrors and mErrMessage carry the outcome of that cancellation between calls.
Imports MySql.Data.MySqlClient
Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Greater than zero means a saved record is loaded; zero or less means a new record, which
    ''' ActiForm and ButtRefr both test.
    ''' </summary>
    Dim CurRec As VariantType
    ''' <summary>
    ''' vbEmpty (0) means view mode; any value of 1 or more, set here as vbNull, means adding or
    ''' editing.
    ''' </summary>
    Dim AddMode As VariantType
    ''' <summary>
    ''' Counts failed cancellations; cmdDel exits at once while it is above zero.
    ''' </summary>
    Dim misErrors As VariantType
    Dim mQuery As String
    Dim mErrMessage As String
    ''' <summary>
    ''' Permission flags that ButtRefr uses to gate the New, Edit, Delete and Preview/Print buttons.
    ''' </summary>
    Dim AlowAdd, AlowEdt, AlowDel, AlowPrnt As Boolean

    ''' <summary>
    ''' Sets each control from the mode: in view mode (AddMode 0) text fields become read-only and
    ''' item-entry controls are hidden; at 1 or more they become editable and visible.
    ''' </summary>
    Private Sub ActiForm()
        TabControl1.SelectedTab = TabPage1
        If AddMode < 1 Then
            vochdate.Enabled = False
        Else
            vochdate.Enabled = True
        End If
        porno.ReadOnly = True
        corrcode.ReadOnly = IIf(AddMode < 1, True, False)
        h_corrcode.Enabled = IIf(AddMode >= 1, True, False)
        refno.ReadOnly = IIf(AddMode < 1, True, False)
        ' Once a document number exists, the correspondent can no longer be changed, even while
        ' editing.
        If AddMode >= 1 And Len(Trim(porno.Text)) > 0 Then
            corrcode.ReadOnly = True
            h_corrcode.Enabled = False
        End If

        pickPOR.Enabled = IIf(AddMode >= 1, True, False)
        itemdesc.Visible = IIf(AddMode >= 1, True, False)
        itemcode.Visible = IIf(AddMode >= 1, True, False)
        GridStock.Visible = IIf(AddMode >= 1, True, False)
        remarks.ReadOnly = IIf(AddMode < 1, True, False)
        txtpkngunit.Visible = IIf(AddMode >= 1, True, False)
        txtpacksize.Visible = IIf(AddMode >= 1, True, False)
        txtwtpunit.Visible = IIf(AddMode >= 1, True, False)
        pkngunit.Visible = IIf(AddMode >= 1, True, False)
        packsize.Visible = IIf(AddMode >= 1, True, False)
        measunit.Visible = IIf(AddMode >= 1, True, False)
        cartamnt.ReadOnly = IIf(AddMode < 1, True, False)
        txtpacksize.Visible = IIf(AddMode >= 1, True, False)
        txtwtpunit.Visible = IIf(AddMode >= 1, True, False)
        txtpkngunit.Visible = IIf(AddMode >= 1, True, False)
        packsize.Visible = IIf(AddMode >= 1, True, False)
        measunit.Visible = IIf(AddMode >= 1, True, False)
        pkngunit.Visible = IIf(AddMode >= 1, True, False)
        invdisca.ReadOnly = IIf(AddMode < 1, True, False)
        invdiscp.ReadOnly = IIf(AddMode < 1, True, False)

        locacode.Visible = IIf(AddMode >= 1, True, False)
        itemdesc.Visible = IIf(AddMode >= 1, True, False)
        itemcode.Visible = IIf(AddMode >= 1, True, False)
        GridStock.Visible = IIf(AddMode >= 1, True, False)
        ' The location description is enabled only when adding a new record (AddMode 1, CurRec 0);
        ' the location code and prefix stay read-only in every case.
        If AddMode >= 1 And CurRec <= 0 Then
            locadesc.Enabled = True
            locacode.ReadOnly = True
            locaprefix.ReadOnly = True
        Else
            locadesc.Enabled = False
            locacode.ReadOnly = True
            locaprefix.ReadOnly = True
        End If
        DataGridView1.ReadOnly = IIf(AddMode < 1, True, False)

        BAdd1.Enabled = IIf(AddMode >= 1, True, False)
        BDel1.Enabled = IIf(AddMode >= 1, True, False)

        ' If the grid has no current row, the cell reads below raise errors that are skipped, so
        ' the item fields keep their old values and the method goes on.
        On Error Resume Next
        If AddMode >= 1 Then
            ' A DBNull cell gives item code 0 and an empty description instead of an error.
            If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value()) = True Then
                itemcode.Text = 0
            Else
                itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
            End If
            If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value()) = True Then
                itemdesc.Text = ""
            Else
                itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
            End If

            ShowStock()
        End If
        On Error GoTo 0

        Call ButtRefr()
        ' Moves focus to the date only in add/edit mode, and only when the date is enabled.
        If AddMode <> vbEmpty Then
            If vochdate.Enabled = True Then vochdate.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Disables every button except Exit, then turns buttons back on by mode, so no button keeps
    ''' its state from the previous mode.
    ''' </summary>
    Private Sub ButtRefr()
        cmdNew.Enabled = False : cmdEdt.Enabled = False : cmdDel.Enabled = False : cmdSav.Enabled = False : cmdRev.Enabled = False
        cmdExt.Enabled = True : cmdPrvw.Enabled = False : cmdPrnt.Enabled = False
        cmdPrev.Enabled = False : cmdNext.Enabled = False
        Select Case AddMode
            Case vbEmpty
                ' Example: in view mode with CurRec 5, AlowEdt True and the cancelled marker
                ' hidden, Edit is enabled; a cancelled document disables Edit, Delete and Preview.
                cmdNew.Enabled = AlowAdd : cmdEdt.Enabled = AlowEdt And CurRec > 0 And isCancel.Visible = False : cmdDel.Enabled = AlowDel And CurRec > 0 And isCancel.Visible = False
                cmdPrvw.Enabled = AlowPrnt And CurRec > 0 And isCancel.Visible = False
                ' Stock that is already consumed locks Edit and Delete when the stock check
                ' setting is 1 or more.
                If isConsumed.Visible = True And sStockCheck >= 1 Then
                    cmdEdt.Enabled = False : cmdDel.Enabled = False
                End If
                cmdPrnt.Enabled = cmdPrvw.Enabled
                cmdSav.Enabled = False : cmdRev.Enabled = False : cmdExt.Enabled = True : cmdPrev.Enabled = True : cmdNext.Enabled = True
            Case Else
                ' While adding or editing, only Save, Revert and Exit stay available.
                cmdSav.Enabled = True : cmdRev.Enabled = True
        End Select
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        TabControl1.SelectedTab = TabPage1
        ' New is ignored unless the form is in view mode; it then starts a blank record with
        ' CurRec 0.
        If AddMode <> vbEmpty Then Exit Sub
        AddMode = vbNull : CurRec = vbEmpty
        InitReco()
    End Sub

    Private Sub cmdEdt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdt.Click
        TabControl1.SelectedTab = TabPage1
        ' An AddMode that is already 1 or more is kept, so a second click just refreshes the
        ' controls.
        If AddMode = vbEmpty Then AddMode = vbNull
        ActiForm()
    End Sub
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        TabControl1.SelectedTab = TabPage1
        Dim cmbAns
        ' Cancellation is offered only in view mode; in add or edit mode the click does nothing.
        If AddMode = vbEmpty Then
            If misErrors > 0 Then Exit Sub
            cmbAns = MsgBox("Are You Sure, Cancel this document ?", MsgBoxStyle.YesNo, "Question")
            If cmbAns = MsgBoxResult.Yes Then
                misErrors = vbEmpty : mErrMessage = ""
                ' The five updates run in order and each runs only if the previous one returned no
                ' message; the first failure skips the rest and rolls back those already done.
                ' sYearTag picks the year's table.
                Dim tranScope As New Transactions.TransactionScope()
                mQuery = "Update ictran" & sYearTag & " set "
                mQuery = mQuery & "iscancel=1 "
                ' Each row is matched by voucher type, voucher number and branch; doubling single
                ' quotes keeps the text inside the SQL literal, and Val turns a non-numeric branch
                ' into 0.
                mQuery = mQuery & "Where vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' and brancode=" & Val(brancode.Text) & " "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update gltran" & sYearTag & " set "
                    mQuery = mQuery & "iscancel=1 "
                    mQuery = mQuery & "Where vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update glmast" & sYearTag & " set "
                    mQuery = mQuery & "iscancel=1,"
                    mQuery = mQuery & "cancuser='" & Replace(sUserId, "'", "''") & "',"
                    ' Records who cancelled the document and when, to the minute.
                    mQuery = mQuery & "cancdate='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
                    mQuery = mQuery & "Where vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If

                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update ICBatchMast" & sYearTag & " set "
                    mQuery = mQuery & "iscancel=1 Where vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If

                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update ICBatchTran" & sYearTag & " set "
                    mQuery = mQuery & "iscancel=1 Where vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If

                ' Removing the GL link is the last step, and a message it returns counts as a
                ' failure just like a failed update.
                If Len(Trim(mErrMessage)) <= 0 Then mErrMessage = RemoveGLLink(brancode.Text, vochtype.Text, vochno.Text)
                ' The scope is committed only when no step returned a message; Dispose ends it
                ' either way.
                If Len(Trim(mErrMessage)) <= 0 Then tranScope.Complete()
                tranScope.Dispose()

                ' On failure the counter rises, which blocks further cancel attempts, and the
                ' message is shown in txtMessage as well as in a box.
                If Len(Trim(mErrMessage)) > 0 Then
                    misErrors = misErrors + 1
                    txtMessage.Text = mErrMessage
                    MsgBox("Cancellation Failed ...... " & Trim(mErrMessage)) : Exit Sub
                Else
                    MsgBox("Document Cancelled Seccessfully!")
                    ' On success the voucher number is cleared and the form returns to view mode
                    ' before InitReco resets the record.
                    vochno.Text = ""
                    AddMode = vbEmpty : CurRec = vbEmpty
                    InitReco()
                End If
            End If
        End If

    End Sub

End Class
