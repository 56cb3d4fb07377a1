' Loads the lines of one voucher into DataGridView1 and handles the grid's mouse and key events
' while the form is in an editing mode. PopDataGridView1 reads the transaction lines, joined with
' their item details, for the branch, voucher type and voucher number typed on the form, and adds
' them as rows of strings. When AddMode is 1 or more, a click on the H_LOCACODE or H_ITEMCODE
' column gets a code from HelpShow, checks it against the location or item table, copies the
' details into the row and the form's text boxes, and then calls ShowStock. F2 in the locacode or
' itemcode column gets a code the same way but does not look it up. The queries share the form's
' mQuery field and the sYearTag table suffix, and lookup errors are reported through mErrMessage.
Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

#Region "Grid Func"
    ''' <summary>
    ''' Rebuilds the grid from the database. Rows whose itemcode is null are skipped, and other null
    ''' fields become 0 for numbers or a single space for text.
    ''' </summary>
    Private Sub PopDataGridView1()

        ' The grid is cleared first so that reloading the same voucher does not add its lines a
        ' second time.
        DataGridView1.Rows.Clear()
        SetupGridView1()
        'Loading Data Grid

        mQuery = "Select b.tranno,b.itemcode,c.itemdesc,c.packsize,c.pkngunit,c.measunit,"
        mQuery = mQuery & "b.porqty,b.qty,b.qtyc,b.qtyp,b.rate,b.amount,b.discpct,b.discamnt,"
        mQuery = mQuery & "b.staxpct,b.staxamnt,b.netamnt,b.porno,b.itemremarks "
        ' sYearTag is appended to both table names. The left join keeps a transaction line even
        ' when its item has no icitems row; the description and unit columns then come back null
        ' and are shown blank.
        mQuery = mQuery & "From (ictran" & sYearTag & " b "
        mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode) "
        mQuery = mQuery & "where b.brancode=" & Val(brancode.Text) & " "
        ' Single quotes in the voucher type and number are doubled so the text stays inside the
        ' SQL string literals. The branch passes through Val, so a non-numeric branch becomes 0.
        mQuery = mQuery & "and b.vochtype='" & Replace(vochtype.Text, "'", "''") & "' and b.vochno='" & Replace(vochno.Text, "'", "''") & "' "
        ' Ordering by tranno makes the grid rows follow the line numbers of the voucher.
        mQuery = mQuery & "order by b.tranno "
        Dim tb As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)

        Dim I As Integer
        Dim dRow As String()
        For I = 0 To tb.Rows.Count - 1
            If IsDBNull(tb.Rows(I).Item("itemcode")) = False Then
                ' Rows.Add places these values by position, so this order must match the column
                ' order that SetupGridView1 gives DataGridView1. The empty string fills the third
                ' column, between itemcode and itemdesc.
                dRow = New String() {IIf(IsDBNull(tb.Rows(I).Item("tranno")), 0, tb.Rows(I).Item("tranno")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("itemcode")), " ", tb.Rows(I).Item("itemcode")), _
                                     "", _
                                     IIf(IsDBNull(tb.Rows(I).Item("itemdesc")), " ", tb.Rows(I).Item("itemdesc")), _
                                      IIf(IsDBNull(tb.Rows(I).Item("packsize")), 0, tb.Rows(I).Item("packsize")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("porqty")), 0, tb.Rows(I).Item("porqty")), _
                                      IIf(IsDBNull(tb.Rows(I).Item("pkngunit")), " ", tb.Rows(I).Item("pkngunit")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("qtyc")), 0, tb.Rows(I).Item("qtyc")), _
                                      IIf(IsDBNull(tb.Rows(I).Item("measunit")), " ", tb.Rows(I).Item("measunit")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("qtyp")), 0, tb.Rows(I).Item("qtyp")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("qty")), 0, tb.Rows(I).Item("qty")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("rate")), 0, tb.Rows(I).Item("rate")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("amount")), 0, tb.Rows(I).Item("amount")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("discpct")), 0, tb.Rows(I).Item("discpct")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("discamnt")), 0, tb.Rows(I).Item("discamnt")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("staxpct")), 0, tb.Rows(I).Item("staxpct")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("staxamnt")), 0, tb.Rows(I).Item("staxamnt")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("netamnt")), 0, tb.Rows(I).Item("netamnt")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("porno")), " ", tb.Rows(I).Item("porno")), _
                                     IIf(IsDBNull(tb.Rows(I).Item("itemremarks")), " ", tb.Rows(I).Item("itemremarks"))}

                ' Only rows with a non-null itemcode reach this point, so every grid row carries
                ' an item code.
                DataGridView1.Rows.Add(dRow)
            End If
        Next I
    End Sub

#End Region

#Region "Data Grid1"
    'DataGridView Handlers --------------------------------------------------------------------------------

    Private Sub DataGridView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        ' Any error, for example when there is no current row, skips that statement and carries
        ' on. Error handling is switched back on before the handler ends.
        On Error Resume Next
        ' When AddMode is below 1, clicking the grid copies nothing into the form.
        If AddMode < 1 Then Exit Sub
        'itemcode
        If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value) Then
            itemcode.Text = 0
        Else
            ' Val turns the cell into a number, so "00123" is shown as "123", and a cell with no
            ' leading digits is shown as "0".
            itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
        End If
        'itemdesc
        If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value) Then
            itemdesc.Text = ""
        Else
            itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
        End If
        ' ShowStock is called only after itemcode and itemdesc have been refreshed from the
        ' current row.
        ShowStock()
        On Error GoTo 0
    End Sub

    Private Sub DataGridView1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Handling this event replaces the grid's default error dialog. Cancel is set, so a value
        ' the cell cannot accept is dropped without a message.
        e.Cancel = True
    End Sub

    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        Dim LocaTb, ItemTb As DataTable
        Dim cPrice As Double
        If AddMode < 1 Then Exit Sub
        With DataGridView1
            ' With no rows there is no current cell or row to work on.
            If .Rows.Count < 1 Then Exit Sub
            'On Cell Click the Stock has to be populated
            'Look for the Locacode in icloca
            If UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "H_LOCACODE" Then
                ' HelpShow's return value is written into the row before it is checked, so an
                ' invalid code stays in the cell together with the error message.
                DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", sBranCode, "")
                mQuery = "Select * from icloca" & sYearTag & " "
                ' Only locations that are not cancelled count, where cancelled means iscancel is
                ' null or 0 or less, and only those in the form's branch.
                mQuery = mQuery & "where (iscancel is null or iscancel<=0) and brancode=" & Val(brancode.Text) & " "
                mQuery = mQuery & "and locacode=" & Val(DataGridView1.CurrentRow.Cells("locacode").Value) & " "
                LocaTb = getdata(dsnCompType, dsnCompStr, mQuery)
                ' mErrMessage is reset to a single space so that an earlier lookup's message does
                ' not carry over.
                mErrMessage = " "
                If LocaTb.Rows.Count <= 0 Then
                    ' A blank code raises no error. Only a non-blank code that matches no location
                    ' is flagged.
                    If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 Then
                        mErrMessage = "Invalid Code, please enter a valid one!"
                        .CurrentCell.Selected = True
                        Beep()
                    End If
                Else
                    If IsDBNull(LocaTb.Rows(0).Item("locacode")) = True Then
                        ' A null code in the found row is flagged unless the click is on the
                        ' grid's last row.
                        If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    Else
                        ' Only the description is copied back. The location code in the cell is
                        ' left as HelpShow returned it.
                        DataGridView1.CurrentRow.Cells("locadesc").Value = IIf(IsDBNull(LocaTb.Rows(0).Item("locadesc")) = True, "", LocaTb.Rows(0).Item("locadesc"))
                    End If
                End If
                'Check --Stock availability Stock avail
                If AddMode >= 1 Then
                    'itemcode
                    If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value) Then
                        itemcode.Text = 0
                    Else
                        itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
                    End If
                    'itemdesc
                    If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value) Then
                        itemdesc.Text = ""
                    Else
                        itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
                    End If
                    ShowStock()
                End If
            ElseIf UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "H_ITEMCODE" Then
                ' The item lookup follows the same pattern as the location lookup above, but it
                ' does not filter by branch.
                DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", sBranCode, "")
                mQuery = "Select * from icitems" & sYearTag & " "
                mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
                mQuery = mQuery & "and itemcode=" & Val(DataGridView1.CurrentRow.Cells("itemcode").Value) & " "
                ItemTb = getdata(dsnCompType, dsnCompStr, mQuery)
                mErrMessage = " "
                If ItemTb.Rows.Count <= 0 Then
                    If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 Then
                        mErrMessage = "Invalid Code, please enter a valid one!"
                        .CurrentCell.Selected = True
                        Beep()
                    End If
                Else
                    If IsDBNull(ItemTb.Rows(0).Item("itemcode")) = True Then
                        If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    Else
                        ' Each item field is copied only when it is not null. A null column keeps
                        ' whatever the row and the form's text box already held.
                        If IsDBNull(ItemTb.Rows(0).Item("itemdesc")) = False Then
                            itemdesc.Text = Trim(ItemTb.Rows(0).Item("itemdesc"))
                            DataGridView1.CurrentRow.Cells("itemdesc").Value = Trim(ItemTb.Rows(0).Item("itemdesc"))
                        End If

                        If IsDBNull(ItemTb.Rows(0).Item("packsize")) = False Then
                            packsize.Text = Val(ItemTb.Rows(0).Item("packsize"))
                            DataGridView1.CurrentRow.Cells("packsize").Value = Val(ItemTb.Rows(0).Item("packsize"))
                        End If

                        If IsDBNull(ItemTb.Rows(0).Item("pkngunit")) = False Then
                            pkngunit.Text = Trim(ItemTb.Rows(0).Item("pkngunit"))
                            DataGridView1.CurrentRow.Cells("pkngunit").Value = Trim(ItemTb.Rows(0).Item("pkngunit"))
                        End If

                        If IsDBNull(ItemTb.Rows(0).Item("measunit")) = False Then
                            measunit.Text = Trim(ItemTb.Rows(0).Item("measunit"))
                            DataGridView1.CurrentRow.Cells("measunit").Value = Trim(ItemTb.Rows(0).Item("measunit"))
                        End If
                        If IsDBNull(ItemTb.Rows(0).Item("staxpct")) = False Then
                            DataGridView1.CurrentRow.Cells("staxpct").Value = Val(ItemTb.Rows(0).Item("staxpct"))
                        End If
                        ' cPrice starts at 0, so an item with a null purcprice gets a rate of 0.
                        cPrice = 0
                        If IsDBNull(ItemTb.Rows(0).Item("purcprice")) = False Then
                            cPrice = Val(ItemTb.Rows(0).Item("purcprice"))
                        End If
                        ' The quantity is cartons times pack size plus loose pieces, using the
                        ' packsize just written. For example, qtyc 3, packsize 12 and qtyp 5 give
                        ' qty 41.
                        DataGridView1.CurrentRow.Cells("qty").Value = Val(DataGridView1.CurrentRow.Cells("qtyc").Value) * Val(DataGridView1.CurrentRow.Cells("packsize").Value) + Val(DataGridView1.CurrentRow.Cells("qtyp").Value)
                        DataGridView1.CurrentRow.Cells("rate").Value = cPrice
                        ' The steps must run in this order, because each figure uses the one
                        ' before it. With qty 41 and rate 2.5, the amount is 102.5.
                        DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                        ' The discount and the tax are rounded to whole units, and Math.Round
                        ' rounds halves to the even neighbour, so 2.5 becomes 2. The tax is
                        ' charged on the amount after the discount.
                        DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                        DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                        ' The net is the amount less the discount plus the tax. With amount 102.5,
                        ' discamnt 10 and staxamnt 15, the net is 107.5.
                        DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                    End If
                End If
                'Check --Stock availability Stock avail
                If AddMode >= 1 Then
                    'itemcode
                    If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value) Then
                        itemcode.Text = 0
                    Else
                        itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
                    End If
                    'itemdesc
                    If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value) Then
                        itemdesc.Text = ""
                    Else
                        itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
                    End If
                    ' The text boxes are refreshed after the item fields are filled, so ShowStock
                    ' runs with the new item code and description.
                    ShowStock()
                End If
            End If
        End With
    End Sub

    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If AddMode < 1 Then Exit Sub
        Select Case e.KeyCode
            ' F2 works only while the grid has the focus and only in the locacode or itemcode
            ' column. Other keys are ignored.
            Case Keys.F2
                With DataGridView1
                    If .Rows.Count < 1 Then Exit Sub
                    If UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then
                        ' Unlike a cell click, F2 only sets the code. It does not look it up, fill
                        ' the description, or call ShowStock.
                        DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", sBranCode, "")
                    Else
                        If UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then
                            DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", sBranCode, "")
                        End If
                    End If
                    ' Focus goes back to the grid after HelpShow returns, so editing can continue
                    ' from the keyboard.
                    .Focus()
                End With
        End Select

    End Sub
#End Region

End Class
