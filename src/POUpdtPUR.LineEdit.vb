' Recalculates a purchase order line in the grid each time one of its cells finishes editing, and
' shows validation messages and stock for it. When a location or item code is edited, the code is
' checked against the year-tagged master tables through getdata. An item lookup fills the row's
' descriptive cells and the matching header textboxes, and loads the purchase price as the rate.
' Quantity and money edits rerun a fixed chain of row calculations. The header itemcode and
' itemdesc fields are filled before ShowStock runs, and RefrTotal runs last so the totals read the
' row values just written.
#Region "Imports"

Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

#End Region

Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

#Region "Save Others"

    ''' <summary>
    ''' Branches on the upper-cased name of the edited column, so the match ignores case. Each
    ''' branch writes only to the current row's cells, the header textboxes and txtMessage, and
    ''' every path that reaches the end calls RefrTotal.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        ' Holds the rows returned by whichever master lookup the edited column triggers; only its
        ' first row is ever read.
        Dim loadeddt As DataTable
        ' The item's purchase price, kept apart so a null price in the item table becomes a rate
        ' of 0.
        Dim pprice As Double

        ' Cell edits are ignored unless the form is in modeAddNew or a higher mode, so browsing a
        ' saved order never recalculates or relooks up anything.
        If AddMode < enumAddMode.modeAddNew Then
            Exit Sub
        End If
        ' Runs only when the grid accepts edits and has rows. Otherwise it falls straight through
        ' to RefrTotal.
        If DataGridView1.ReadOnly = False And DataGridView1.RowCount > 0 Then
            ' Clears the message with a single space, so a message from an earlier cell does not
            ' linger.
            txtMessage.Text = " "
            With DataGridView1
                If UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then
                    ' Typing "?" in the code cell replaces it with whatever HelpShow returns, and
                    ' that value is then validated like a typed code.
                    If DataGridView1.CurrentRow.Cells("locacode").Value = "?" Then
                        DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", sBranCode, "")
                    End If
                    ' The location table name carries sYearTag, and the lookup also filters on the
                    ' header brancode. Rows whose iscancel or inactive is null or not above 0
                    ' count as live.
                    mQuery = "Select * from icloca" & sYearTag & " "
                    mQuery = mQuery & "where (iscancel is null or iscancel<=0) and brancode=" & Val(brancode.Text) & " "
                    mQuery = mQuery & "and (inactive is null or inactive<=0) "
                    ' Val turns the cell text into a number, so non-numeric text becomes 0 and is
                    ' looked up as code 0.
                    mQuery = mQuery & "and locacode=" & Val(DataGridView1.CurrentRow.Cells("locacode").Value) & " "
                    loadeddt = getdata(dsnCompType, dsnCompStr, mQuery)
                    txtMessage.Text = " "
                    ' No matching location: the error shows only when the cell holds non-blank
                    ' text, so clearing the cell passes without a message.
                    If loadeddt.Rows.Count <= 0 Then
                        If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 Then
                            txtMessage.Text = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    Else
                        ' A row came back but its code column is null. The error is suppressed on
                        ' the grid's last row.
                        If IsDBNull(loadeddt.Rows(0)("locacode")) Then
                            If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"

                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            ' Copies the location description into the row, using an empty string
                            ' when the table value is null.
                            DataGridView1.CurrentRow.Cells("locadesc").Value = IIf(IsDBNull(loadeddt.Rows(0)("locadesc")), "", loadeddt.Rows(0)("locadesc"))
                        End If
                    End If

                    ' Copies this row's item into the header fields before ShowStock, so the stock
                    ' shown belongs to the row just edited. A null item code shows as 0.
                    If AddMode >= enumAddMode.modeAddNew Then
                        If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value) Then
                            itemcode.Text = 0
                        Else
                            itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
                        End If
                        If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value) Then
                            itemdesc.Text = ""
                        Else
                            itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
                        End If
                        ShowStock()
                    End If
                ElseIf UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then
                    ' Same "?" help path as for locations, using the item help list.
                    If DataGridView1.CurrentRow.Cells("itemcode").Value = "?" Then
                        DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", sBranCode, "")
                    End If
                    ' Unlike the location lookup, the item query is not filtered by branch, only
                    ' by the cancel and inactive flags.
                    mQuery = "Select a.* "
                    mQuery = mQuery & "from icitems" & sYearTag & " a "
                    mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
                    mQuery = mQuery & "and (a.inactive is null or a.inactive<=0) "
                    mQuery = mQuery & "and a.itemcode=" & Val(DataGridView1.CurrentRow.Cells("itemcode").Value) & " "

                    loadeddt = getdata(dsnCompType, dsnCompStr, mQuery)
                    txtMessage.Text = " "
                    If loadeddt.Rows.Count <= 0 Then
                        If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 Then
                            txtMessage.Text = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    Else
                        If IsDBNull(loadeddt.Rows(0)("itemcode")) Then
                            If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"
                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            ' Each item attribute is copied only when the table value is non-null.
                            ' A null leaves the existing textbox and cell unchanged, so a value
                            ' from a previously chosen item can survive.
                            If IsDBNull(loadeddt.Rows(0)("itemdesc")) Then

                            Else
                                itemdesc.Text = Trim(loadeddt.Rows(0)("itemdesc"))
                                DataGridView1.CurrentRow.Cells("itemdesc").Value = Trim(loadeddt.Rows(0)("itemdesc"))
                            End If
                            If IsDBNull(loadeddt.Rows(0)("packsize")) Then

                            Else
                                packsize.Text = Val(loadeddt.Rows(0)("packsize"))
                                DataGridView1.CurrentRow.Cells("packsize").Value = Val(loadeddt.Rows(0)("packsize"))
                            End If

                            If IsDBNull(loadeddt.Rows(0)("pkngunit")) Then

                            Else
                                pkngunit.Text = Trim(loadeddt.Rows(0)("pkngunit"))
                                DataGridView1.CurrentRow.Cells("pkngunit").Value = Trim(loadeddt.Rows(0)("pkngunit"))
                            End If

                            If IsDBNull(loadeddt.Rows(0)("measunit")) Then

                            Else
                                measunit.Text = Trim(loadeddt.Rows(0)("measunit"))
                                DataGridView1.CurrentRow.Cells("measunit").Value = Trim(loadeddt.Rows(0)("measunit"))
                            End If

                            ' Sales tax percent goes only into the grid row. No header field
                            ' receives it.
                            If IsDBNull(loadeddt.Rows(0)("staxpct")) Then

                            Else

                                DataGridView1.CurrentRow.Cells("staxpct").Value = Val(loadeddt.Rows(0)("staxpct"))
                            End If

                            ' Reset before the null check so an item without a purchase price gets
                            ' a rate of 0 instead of the previous item's price.
                            pprice = 0
                            If IsDBNull(loadeddt.Rows(0)("purcprice")) Then

                            Else
                                pprice = Val(loadeddt.Rows(0)("purcprice"))
                            End If
                            ' Quantity is qtyc times the item's packsize plus qtyp. For example
                            ' qtyc 3, packsize 12 and qtyp 5 give qty 41. It is recomputed here
                            ' because packsize may have just changed.
                            DataGridView1.CurrentRow.Cells("qty").Value = Val(DataGridView1.CurrentRow.Cells("qtyc").Value) * Val(DataGridView1.CurrentRow.Cells("packsize").Value) + Val(DataGridView1.CurrentRow.Cells("qtyp").Value)
                            ' Choosing or re-entering an item code overwrites any manually typed
                            ' rate with the item's purchase price.
                            DataGridView1.CurrentRow.Cells("rate").Value = pprice
                            ' From here the order matters: each line reads the cell written by the
                            ' line before it. Amount is qty times rate (41 × 2.5 = 102.5), rounded
                            ' to 2 decimals.
                            DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                            ' Discount amount is rounded to 0 decimals with Math.Round's default
                            ' half-to-even rule, so 12.5 becomes 12 and 13.5 becomes 14.
                            DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                            ' Sales tax is charged on amount less discount, and is also rounded to
                            ' a whole value.
                            DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                            ' Net amount is amount minus discount plus tax, rounded to 2 decimals.
                            ' Because discount and tax are whole numbers, net keeps only the
                            ' amount's fraction.
                            DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                        End If
                    End If

                    ' Refreshes the header item fields and stock after the item lookup, whether it
                    ' succeeded or not, so ShowStock reflects whatever code now sits in the row.
                    If AddMode >= enumAddMode.modeAddNew Then
                        If IsDBNull(DataGridView1.CurrentRow.Cells("itemcode").Value) Then
                            itemcode.Text = 0
                        Else
                            itemcode.Text = Val(DataGridView1.CurrentRow.Cells("itemcode").Value)
                        End If
                        If IsDBNull(DataGridView1.CurrentRow.Cells("itemdesc").Value) Then
                            itemdesc.Text = ""
                        Else
                            itemdesc.Text = Trim(DataGridView1.CurrentRow.Cells("itemdesc").Value)
                        End If
                        ShowStock()
                    End If
                ElseIf UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "QTYC" Then
                    ' Editing qtyc reruns the full chain from qty onward with the rate already in
                    ' the row. The item price is not reloaded.
                    DataGridView1.CurrentRow.Cells("qty").Value = Val(DataGridView1.CurrentRow.Cells("qtyc").Value) * Val(DataGridView1.CurrentRow.Cells("packsize").Value) + Val(DataGridView1.CurrentRow.Cells("qtyp").Value)
                    DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                    DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf UCase(DataGridView1.Columns(.CurrentCell.ColumnIndex).Name) = "QTYP" Then
                    ' Editing qtyp runs the same chain as editing qtyc.
                    DataGridView1.CurrentRow.Cells("qty").Value = Val(DataGridView1.CurrentRow.Cells("qtyc").Value) * Val(DataGridView1.CurrentRow.Cells("packsize").Value) + Val(DataGridView1.CurrentRow.Cells("qtyp").Value)
                    DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                    DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "RATE" Then
                    ' A negative rate is rejected, but the typed value stays in the cell. Exiting
                    ' here also skips RefrTotal, so the row amounts and totals keep their earlier
                    ' values.
                    If Val(DataGridView1.CurrentRow.Cells("rate").Value) < 0 Then
                        txtMessage.Text = "Negative Rate is not allowed!"
                        .CurrentCell.Selected = True
                        Beep()
                        Exit Sub
                    End If
                    ' A valid rate edit recomputes amount from the existing qty, then discount,
                    ' tax and net in the same order as the item path.
                    DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                    DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "AMOUNT" Then

                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "DISCPCT" Then
                    ' A discount percent edit leaves qty and amount alone and recomputes only
                    ' discount, tax and net. An edit to the amount column itself triggers no
                    ' recalculation.
                    DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "DISCAMNT" Then
                    ' An edit to discamnt is immediately overwritten by the value derived from
                    ' discpct, so the discount can only be changed through the percentage.
                    DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "STAXPCT" Then
                    ' A tax percent change recomputes tax on the current amount less discount,
                    ' then net.
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "STAXAMNT" Then
                    ' As with discamnt, a typed tax amount is replaced by the value derived from
                    ' staxpct.
                    DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 0)
                    DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                ElseIf DataGridView1.Columns(.CurrentCell.ColumnIndex).Name.ToUpper = "NETAMNT" Then

                End If
            End With
        End If
        ' Runs after every branch that does not exit early, including the read-only or empty-grid
        ' case and edits to amount or netamnt, which change nothing in the row.
        RefrTotal()
        Exit Sub

    End Sub

#End Region


End Class
