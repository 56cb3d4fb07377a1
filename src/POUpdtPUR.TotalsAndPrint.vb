' Keeps a purchase order form's totals in step with its item grid, and looks up stock and pack
' details for the current item. It also prints the voucher through a Crystal report and builds an
' HTML quotation page. The total boxes are filled by RefrTotal, which runs when a grid row is
' deleted and, while AddMode is 1 or more, when the cartage or invoice discount percent box
' changes. RefrPrnt queries the saved voucher header and lines and hands them to the report. The
' HTML builder reads line rows from the class-level dtTable and totals from the form boxes, so
' both must be filled before it is called.
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Class POUpdtPUR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Running count of grid rows visited by RefrTotal; it is reset to 0 at the start of every
    ''' recompute, so it only reflects the latest pass.
    ''' </summary>
    Dim mtranno As Integer

    ''' <summary>
    ''' Class-level line table read by ConvertToHtmlFile_with_Images; it needs the columns tranno,
    ''' itemcode, itemdesc, itembrand, qty, rate, discpct and amount, and must not be Nothing when
    ''' that method runs.
    ''' </summary>
    Dim dtTable As System.Data.DataTable

    ''' <summary>
    ''' Without this recompute the totals would still include the row the user just removed.
    ''' </summary>
    Private Sub DataGridView1_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
        RefrTotal()
    End Sub

    ''' <summary>
    ''' Recomputes every total from scratch on each call. For amount 1000, discount 50 and tax 170,
    ''' gnetamnt is 1120; with invdisca 56 and cartamnt 30, tnetamnt is 1064 and nnetamnt is 1094.
    ''' </summary>
    Private Sub RefrTotal()
        ' Any statement that raises, such as Val on a cell value it cannot convert, is skipped.
        ' That row's contribution is then lost, and the box keeps its earlier running value.
        On Error Resume Next
        Dim mcount As Integer
        ' The text boxes act as the accumulators themselves: each step reads a box back with Val,
        ' adds the cell and writes the sum back. They must be zeroed first or the old totals would
        ' be added to.
        tqty.Text = 0
        tamount.Text = 0
        tdiscamnt.Text = 0
        tstaxamnt.Text = 0
        gnetamnt.Text = 0
        mtranno = 0
        For mcount = 0 To DataGridView1.Rows.Count - 1
            mtranno = mtranno + 1
            ' Val turns blank or non-numeric cell text into 0, so such cells add nothing to the
            ' sums.
            tqty.Text = Val(tqty.Text) + Val(DataGridView1.Rows(mcount).Cells("qty").Value)
            tamount.Text = Val(tamount.Text) + Val(DataGridView1.Rows(mcount).Cells("amount").Value)
            tdiscamnt.Text = Val(tdiscamnt.Text) + Val(DataGridView1.Rows(mcount).Cells("discamnt").Value)
            tstaxamnt.Text = Val(tstaxamnt.Text) + Val(DataGridView1.Rows(mcount).Cells("staxamnt").Value)
        Next

        ' Header-level net: line amounts less line discounts plus line sales tax. Invoice discount
        ' and cartage are applied after this.
        gnetamnt.Text = Val(tamount.Text) - Val(tdiscamnt.Text) + Val(tstaxamnt.Text)
        ' The invoice discount amount is derived only when a percent is entered. With the percent
        ' blank or 0, whatever amount is already in invdisca stays and is still subtracted below.
        If Val(invdiscp.Text) <> 0 Then
            ' Math.Round with 0 digits rounds half to even by default, so a discount of 2.5
            ' becomes 2 and 3.5 becomes 4.
            invdisca.Text = Math.Round(Val(gnetamnt.Text) * calcDiv(Val(invdiscp.Text), 100.0), 0)
        End If

        ' Invoice discount comes off the header net first; cartage is then added on top to give
        ' the final payable in nnetamnt.
        tnetamnt.Text = Val(gnetamnt.Text) - Val(invdisca.Text)
        nnetamnt.Text = Val(tnetamnt.Text) + Val(cartamnt.Text)

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Runs two queries for the item in itemcode. The first fills GridStock with stock per branch
    ''' and location as of the voucher date. The second copies pack size and units from the item
    ''' master into the form.
    ''' </summary>
    Private Sub ShowStock()
        Dim adsStock As DataTable
        ' Stock is the sum of quantity times drcrsign, so a receipt of 10 with sign 1 and an issue
        ' of 4 with sign -1 give 6. A null qty or sign counts as 0 and adds nothing.
        mQuery = "select a.brancode,a.locacode,b.LocaDesc as StoreName,sum(isnull(a.qty,0)*isnull(a.drcrsign,0)) as Stock "
        ' The transaction table name is built by appending sYearTag, so stock comes only from that
        ' tagged table.
        mQuery = mQuery & "from (ictran" & sYearTag & " a left join icloca b on b.locacode=a.locacode) "
        ' Only uncancelled rows (iscancel null or not above 0) flagged as stock transactions
        ' count. itemcode goes through Val, so non-numeric text queries item 0.
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.stcktran=1 and a.itemcode=" & Val(itemcode.Text) & " "
        ' Includes every transaction dated up to the voucher date, formatted with sDtQuery for the
        ' database.
        mQuery = mQuery & "and a.vochdate<='" & Format(vochdate.Value, sDtQuery) & "' "
        mQuery = mQuery & "group by a.brancode,a.locacode,b.locadesc order by a.brancode,a.locacode "
        adsStock = getdata(dsnCompType, dsnCompStr, mQuery)

        ' Binding replaces the grid's columns with the query's. The column settings below depend
        ' on the aliases brancode, locacode, StoreName and Stock in the select.
        GridStock.DataSource = adsStock
        GridStock.Refresh()
        With GridStock
            .Columns("brancode").Visible = False
            .Columns("locacode").Visible = False
            .Columns("StoreName").Width = 150
            .Columns("Stock").Width = 100
        End With

        mQuery = "Select a.* "
        mQuery = mQuery & "from icitems" & sYearTag & " a "
        ' Cancelled or inactive items return no row, so their pack details are not loaded.
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
        mQuery = mQuery & "and (a.inactive is null or a.inactive<=0) "
        mQuery = mQuery & "and a.itemcode=" & Val(itemcode.Text) & " "
        Dim adsSrc As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)

        ' With no matching item the method returns early and the pack fields keep the values from
        ' the previous item.
        If adsSrc.Rows.Count <= 0 Then Exit Sub

        If IsDBNull(adsSrc.Rows(0).Item("itemcode")) Then
            Exit Sub
        End If

        ' Each field is overwritten only when the database value is not null. A null leaves the
        ' earlier item's value in place.
        If Not IsDBNull(adsSrc.Rows(0).Item("packsize")) Then
            packsize.Text = Val(adsSrc.Rows(0).Item("packsize"))
        End If

        If Not IsDBNull(adsSrc.Rows(0).Item("measunit")) Then
            measunit.Text = Trim(adsSrc.Rows(0).Item("measunit"))
        End If

        If Not IsDBNull(adsSrc.Rows(0).Item("pkngunit")) Then
            pkngunit.Text = Trim(adsSrc.Rows(0).Item("pkngunit"))
        End If
        On Error GoTo 0
    End Sub

    Private Sub cmdSwBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSwBranch.Click
        Dim mHelpStr As String
        ' Branch switching is refused while AddMode is above 0, so the branch cannot change under
        ' a record being entered.
        If AddMode > 0 Then Exit Sub

        mHelpStr = HelpShow("brancode", Me.Name, brancode.Text, "brancode", sBranCode, "")
        ' A blank result from the help list is treated as no choice; only a real selection changes
        ' the branch and reloads through InitReco.
        If Len(Trim(mHelpStr)) > 0 Then
            brancode.Text = mHelpStr
            InitReco()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem2.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub cmdext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the saved voucher from the database, not the grid, and feeds it to the POPrntPUR
    ''' report. The destout argument picks preview or direct print.
    ''' </summary>
    Private Sub RefrPrnt(ByVal destout As Integer)
        Dim dtTable As DataTable
        Dim rpt As ShowReport
        Dim mQuery As String
        TabControl1.SelectedTab = TabPage1
        Me.Cursor = Cursors.AppStarting

        ' Company details are selected as literal columns, so they repeat on every line row.
        ' Single quotes are doubled so a value containing an apostrophe still forms valid SQL.
        mQuery = "select '" & Replace(scompnameprint, "'", "''") & "' as distname,"
        mQuery = mQuery & "'" & Replace(sCompaddr, "'", "''") & "' as distaddr,'" & Replace(sComptelno, "'", "''") & "' as disttel,"
        mQuery = mQuery & "'" & Replace(sCompUrl, "'", "''") & "' as url,'" & Replace(sCompemailid, "'", "''") & "' as emailid,"
        mQuery = mQuery & "'" & Replace(sCompgstno, "'", "''") & "' as sregno,'" & Replace(sCompntnno, "'", "''") & "' as ntnno,"
        mQuery = mQuery & "a.vochtype,a.vochno,a.vochdate,a.refno,a.refdate,a.remarks,a.remarksheading,"
        mQuery = mQuery & "a.corrcode as PrtyCode,c.acctdesc as PrtyDesc,"
        mQuery = mQuery & "a.prtyname as PrtyName,a.prtyname as acctdesc,"
        mQuery = mQuery & "a.address,a.telno,c.strno,"
        mQuery = mQuery & "b.tranno,b.locacode,b.itemcode,d.itemdesc,d.packsize,d.pkngunit,d.measunit,"
        mQuery = mQuery & "g.branddesc as itembrand,isnull(b.qty,0) as qty,isnull(b.qtyc,0) as qtyc,isnull(b.qtyp,0) as qtyp,"
        mQuery = mQuery & "b.rate,b.amount,b.discpct,b.discamnt,b.staxpct,b.staxamnt,b.netamnt,b.itemremarks,"
        mQuery = mQuery & "b.invdiscp,b.invdisca,a.cartamnt,"
        mQuery = mQuery & "a.shipterms,a.shipmethod,a.payterms,a.deliverydate,a.deliveryplace "
        ' Left joins start from the voucher header, so a header with no lines still returns one
        ' row with null line fields. isnull turns those quantities into 0.
        mQuery = mQuery & "from ((((glmast" & sYearTag & " a "
        mQuery = mQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
        mQuery = mQuery & "left join glaccts" & sYearTag & " c on c.brancode=a.brancode and c.acctcode=a.corrcode) "
        mQuery = mQuery & "left join icitems" & sYearTag & " d on d.itemcode=b.itemcode) "
        mQuery = mQuery & "left join icitembrands g on g.brandcode=d.brandcode) "
        ' The voucher is identified by branch, type and number together. Ordering by tranno keeps
        ' report lines in entry order.
        mQuery = mQuery & "where a.brancode=" & Val(brancode.Text) & " "
        mQuery = mQuery & "and a.vochtype='" & Replace(vochtype.Text, "'", "''") & "' "
        mQuery = mQuery & "and a.vochno='" & Replace(vochno.Text, "'", "''") & "' "
        mQuery = mQuery & "order by b.tranno"

        dtTable = getdata(dsnCompType, dsnCompStr, mQuery)

        ' The cursor is restored before the message so it does not stay in the busy state when
        ' nothing is printed.
        If dtTable.Rows.Count <= 0 Then
            Me.Cursor = Cursors.Default
            MsgBox("Data not exist for selected criteria")
            Exit Sub
        End If

        Dim POPrntObj As New POPrntPUR
        POPrntObj.SetDataSource(dtTable)
        ' Parameters are set by position: 0 is the company name and 1 and 2 are the invoice
        ' discount percent and amount. The last two come from the form boxes, so unsaved edits
        ' there show on the printout.
        POPrntObj.SetParameterValue(0, Trim(scompnameprint))
        POPrntObj.SetParameterValue(1, Val(invdiscp.Text))
        POPrntObj.SetParameterValue(2, Val(invdisca.Text))
        Me.Cursor = Cursors.Default

        rpt = New ShowReport
        With rpt
            .CrystalReportViewer1.ReportSource = POPrntObj
            ' A destout of 1 previews the report. Any other value sends it straight to the printer
            ' without showing the viewer, and then releases the viewer and the report.
            If destout = 1 Then
                ' In preview the viewer keeps the report open as its source; nothing is disposed
                ' on this path.
                .Show()
            Else
                .CrystalReportViewer1.PrintReport()
                .Dispose()
                POPrntObj.Dispose()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds a quotation page as one HTML string: a header block from the form fields, a
    ''' nine-column line table from dtTable, three summary rows and a signature block. It returns
    ''' the text and writes nothing to disk.
    ''' </summary>
    Private Function ConvertToHtmlFile_with_Images() As String
        Dim strData As New System.Text.StringBuilder()

        strData.Append("<html xmlns='http://www.w3.org/1999/xhtml'>")
        strData.Append("<head>")
        strData.Append("<title>")
        strData.Append("</title>")
        strData.Append("<style>")
        strData.Append("p.ex1 {")
        strData.Append("padding-bottom: 25px;")
        strData.Append("}")
        strData.Append("</style>")
        strData.Append("</head>")
        strData.Append("<body>")

        strData.Append("<br />")
        strData.Append("<center><h1>" & scompnameprint & "</center></h1>")
        strData.Append("<center><h3>Quotation</center></h3>")
        strData.Append("</p>")
        strData.Append("</p>")

        strData.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size:x-small;'>")
        strData.Append("<tr align='left' valign='top'>")
        strData.Append("<td width='90px' align='left' valign='top'>Customer :</td>")
        strData.Append("<td width='400px' align='left' valign='top' style='border: solid 1px blue;'>")
        ' Header values are inserted as typed, and the Address cell below is left empty.
        strData.Append(corrcode.Text)
        strData.Append("</td>")
        strData.Append("<td width='90px' align='left' valign='top'>Quotation :</td>")
        strData.Append("<td width='120px' align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append(vochtype.Text & " - " & vochno.Text)
        strData.Append("</td>")
        strData.Append("<td width='90px' align='right' valign='top'>Date :</td>")
        strData.Append("<td width='120px' align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append(Format(vochdate.Value, "dd-MMM-yyyy"))
        strData.Append("</td>")
        strData.Append("</tr>")
        strData.Append("<tr></tr>")

        strData.Append("<tr align='left' valign='top'>")
        strData.Append("<td width='90px' align='left' valign='top'>Name :</td>")
        strData.Append("<td width='400px' align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append(prtyname.Text)
        strData.Append("</td>")
        strData.Append("</tr>")

        strData.Append("<tr align='left' valign='top'>")
        strData.Append("<td width='90px' align='left' valign='top'>Address :</td>")
        strData.Append("<td width='400px' align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")
        strData.Append("</tr>")

        strData.Append("<tr align='left' valign='top'>")
        strData.Append("<td width='90px' align='left' valign='top'>Contact # :</td>")
        strData.Append("<td width='400px' align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append(telno.Text)
        strData.Append("</td>")
        strData.Append("</tr>")
        strData.Append("</table>")
        strData.Append("</p>")
        strData.Append("</p>")

        strData.Append("<table width='100%' align='center' border='1px' cellpadding='5' cellspacing='0' ")
        strData.Append("style='border: solid 1px Silver; font-size: x-small;'>")
        strData.Append("<tr align='center' valign='top'>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("S.No.")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Item_Code")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Item_Description")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Picture")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Qty")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Unit_Price")
        strData.Append("</strong>")
        strData.Append("</td>")
        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Disc%")
        strData.Append("</strong>")
        strData.Append("</td>")
        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Net Price")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
        strData.Append("<strong>")
        strData.Append("Amount")
        strData.Append("</strong>")
        strData.Append("</td>")

        strData.Append("</tr>")

        Dim i As Integer
        Dim dblUnitPrice As Double

        ' Emits one table row per dtTable row. The Picture column is written as an empty cell for
        ' every line.
        For i = 0 To dtTable.Rows.Count - 1
            strData.Append("<tr align='left' valign='top'>")
            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("tranno"))
            strData.Append("</td>")

            strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("itemcode"))
            strData.Append("</td>")

            strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("itemdesc"))
            ' Description and brand go into the same cell one after the other, with no separator
            ' between them.
            strData.Append(dtTable.Rows(i)("itembrand"))
            strData.Append("</td>")

            strData.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
            strData.Append("</td>")

            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("qty"))
            strData.Append("</td>")

            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("rate"))
            strData.Append("</td>")

            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("discpct"))
            strData.Append("</td>")

            ' Net price is the rate reduced by rate times calcDiv(discpct, 100.0). A null or zero
            ' discpct shows the plain rate, so calcDiv is only called when a nonzero percent
            ' exists.
            If IsDBNull(dtTable.Rows(i)("discpct")) Then
                dblUnitPrice = Val(dtTable.Rows(i)("rate"))
            Else
                If Val(dtTable.Rows(i)("discpct")) <> 0 Then
                    dblUnitPrice = Val(dtTable.Rows(i)("rate")) - (Val(dtTable.Rows(i)("rate")) * calcDiv(Val(dtTable.Rows(i)("discpct")), 100.0))
                Else
                    dblUnitPrice = Val(dtTable.Rows(i)("rate"))
                End If
            End If

            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            ' Net price is shown to 4 decimals, while the summary totals below are rounded to 2.
            strData.Append(Math.Round(dblUnitPrice, 4))
            strData.Append("</td>")

            strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
            strData.Append(dtTable.Rows(i)("amount"))
            strData.Append("</td>")

            strData.Append("</tr>")
        Next

        ' Each summary row has seven empty cells followed by a label and a value. This puts the
        ' label under Net Price and the value under Amount in the nine-column table.
        strData.Append("<tr align='left' valign='top'>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("Sub Total : ")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ' Totals come from the form boxes filled by RefrTotal, not from dtTable. They agree with
        ' the listed lines only when the grid and dtTable hold the same lines.
        strData.Append(Math.Round(Val(tamount.Text), 2))
        strData.Append("</td>")
        strData.Append("</tr>")

        strData.Append("<tr align='left' valign='top'>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("Discount : ")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append(Math.Round(Val(tdiscamnt.Text), 2))
        strData.Append("</td>")
        strData.Append("</tr>")

        strData.Append("<tr align='left' valign='top'>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        strData.Append("</td>")

        strData.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        strData.Append("Gross Amount : ")
        strData.Append("</td>")

        strData.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        ' Gross here is amount less line discount only, leaving out tax, invoice discount and
        ' cartage. For 1000 and 50 it shows 950.
        strData.Append(Math.Round(Val(tamount.Text) - Val(tdiscamnt.Text), 2))
        strData.Append("</td>")
        strData.Append("</tr>")
        strData.Append("</table>")

        strData.Append("<br />")
        strData.Append("<br />")
        strData.Append("<br />")
        strData.Append("<br />")

        ' Two-column signature block: a ruled line above each of the Accounts and Sales captions.
        strData.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size: small;'>")
        strData.Append("<tr align='center' valign='top'>")

        strData.Append("<td width='200px' align='left' valign='top' ><hr style='border: 1px solid black;'/></td>")
        strData.Append("<td width='200px' align='right' valign='top' ><hr style='border: 1px solid black;'/></td>")

        strData.Append("</tr>")
        strData.Append("<tr align='center' valign='top'>")
        strData.Append("<td width='200px' align='left' valign='top' >Accounts</td>")
        strData.Append("<td width='200px' align='right' valign='top' >Sales</td>")

        strData.Append("</tr>")

        strData.Append("</table>")

        strData.Append("<br />")
        strData.Append("<br />")

        strData.Append("</body>")
        strData.Append("</html>")

        Return strData.ToString()
    End Function


    Private Sub corrcode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles corrcode.TextChanged

    End Sub

    ''' <summary>
    ''' Totals follow cartage edits only while AddMode is 1 or more, so text set on the box outside
    ''' that mode leaves the totals untouched.
    ''' </summary>
    Private Sub cartamnt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cartamnt.TextChanged
        If AddMode >= 1 Then
            RefrTotal()
        End If
    End Sub

    ''' <summary>
    ''' Changing the percent makes RefrTotal derive invdisca again from the new value.
    ''' </summary>
    Private Sub invdiscp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles invdiscp.TextChanged
        If AddMode >= 1 Then
            RefrTotal()
        End If
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached with AddHandler.
    ''' </summary>
    Private Sub invdisca_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AddMode >= 1 Then
            RefrTotal()
        End If
    End Sub

    ''' <summary>
    ''' Also has no Handles clause. It switches to the first tab, marks the voucher as new when
    ''' AddMode holds its default value, and calls ActiForm in either case.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TabControl1.SelectedTab = TabPage1
        If AddMode = Nothing Then
            ' vbNull is the VariantType.Null constant, which equals 1, so the AddMode >= 1 checks
            ' in the total handlers pass afterwards.
            AddMode = vbNull
            vochno.Text = "**NEW**"
        End If
        ActiForm()
    End Sub

    ''' <summary>
    ''' Opens the FindUnInvoiced dialog for the current voucher type and branch and loads the
    ''' voucher picked there.
    ''' </summary>
    Private Sub cmdViewUnInvoiced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        TabControl1.SelectedTab = TabPage1
        ' Reset before the dialog opens so a selection left from an earlier lookup is not mistaken
        ' for a new one.
        sHelpSele = False
        Dim FindObj As New FindUnInvoiced()
        With FindObj
            .vochtype.Text = vochtype.Text
            .brancode.Text = brancode.Text
            .ShowDialog()
        End With
        ' Only a confirmed, non-blank selection changes the voucher number.
        If sHelpSele = True Then
            Dim mHelpStr As String = sHelpText
            If Len(Trim(mHelpStr)) = 0 Then Exit Sub
            vochno.Text = mHelpStr
            ' AddMode is set back to its default before InitReco runs, so the chosen voucher loads
            ' as an existing record.
            AddMode = Nothing
            InitReco()
        End If
    End Sub

End Class
