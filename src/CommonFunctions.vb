''' <summary>
''' Shared routines of the forms: arithmetic, store list, pick lists, document numbering and the
''' ledger link of stock documents.
''' </summary>
Public Module CommonFunctions

    ''' <summary>a / b, and 0 when b is 0.</summary>
    Public Function calcDiv(ByVal nValue As Double, ByVal nBy As Double) As Double
        If nBy = 0 Then Return 0
        Return nValue / nBy
    End Function

    ''' <summary>
    ''' Code (locacode) and name (locadesc) of the uncancelled, active stores. The code comes as a
    ''' double, the type of the Val() that the form sets as the list's SelectedValue.
    ''' </summary>
    Public Function GetLocations() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select cast(locacode as double) as locacode,locadesc from icloca where (iscancel is null or iscancel<=0) and (inactive is null or inactive<=0) order by locacode")
    End Function

    ''' <summary>
    ''' Opens the pick list for a code and returns the picked code, or "" when none was picked.
    ''' sExtra narrows the purchase orders to one vendor.
    ''' </summary>
    Public Function HelpShow(ByVal sHelpFor As String, ByVal sFormName As String, ByVal sCurrent As String, ByVal sField As String, ByVal sBrancode As String, ByVal sExtra As String) As String
        Dim sSql As String
        Select Case LCase(sHelpFor)
            Case "brancode"
                sSql = "select brancode as Code,branname as Name from glbranch where (iscancel is null or iscancel<=0) order by brancode"
            Case "locacode"
                sSql = "select locacode as Code,locadesc as Name,locaprefix as Prefix from icloca where (iscancel is null or iscancel<=0) and (inactive is null or inactive<=0) and brancode=@p0 order by locacode"
            Case "itemcode"
                sSql = "select itemcode as Code,itemdesc as Name,packsize,pkngunit,measunit,purcprice from icitems" & sYearTag & " where (iscancel is null or iscancel<=0) and (inactive is null or inactive<=0) order by itemcode"
            Case "corrcode"
                sSql = "select acctcode as Code,acctdesc as Name,telno from glaccts" & sYearTag & " where brancode=@p0 order by acctcode"
            Case "porno"
                sSql = "select vochno as Code,vochdate as Date,corrcode as Vendor,prtyname as Name from glmast" & sYearTag & " where brancode=@p0 and vochtype='POR' and (iscancel is null or iscancel<=0) and docstatus='OPEN' and (@p1='' or corrcode=@p1) order by vochno"
            Case Else
                Return ""
        End Select
        sHelpSele = False
        Using frm As New HelpList(sFormName & " - " & sField, sSql, sCurrent, Val(sBrancode), Trim(sExtra))
            frm.ShowDialog()
        End Using
        Return IIf(sHelpSele, sHelpText, "")
    End Function

    ''' <summary>
    ''' The next free number of a branch's documents of one type: store prefix, two-digit year,
    ''' then a five-digit serial one above the highest used with that stem.
    ''' </summary>
    Public Function ChckOEVno(ByVal nBrancode As Double, ByVal sVochtype As String, ByVal sYY As String, ByVal sPrefix As String) As String
        Dim sStem As String = sPrefix & sYY
        Dim sLast As String = getitem(dsnCompType, dsnCompStr, "select max(cast(substring(vochno,@p2) as unsigned)) from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 and left(vochno,@p3)=@p4", nBrancode, sVochtype, Len(sStem) + 1, Len(sStem), sStem)
        Return sStem & Format(Val(sLast) + 1, "00000")
    End Function

    ''' <summary>
    ''' Writes a stock document's ledger lines anew from its saved header and uncancelled lines:
    ''' the net (lines less invoice discount plus cartage) goes to the store's stock account and,
    ''' on the other side, to the vendor. A receipt debits stock; a return (PRT) credits it.
    ''' Returns "" or the error message.
    ''' </summary>
    Public Function GenrGLLink(ByVal sBrancode As String, ByVal sVochtype As String, ByVal sVochno As String) As String
        Dim sSql As String = "select a.vochdate,a.corrcode,b.acctcode,"
        sSql = sSql & "(select ifnull(sum(c.netamnt),0) from ictran" & sYearTag & " c where (c.iscancel is null or c.iscancel<=0) "
        sSql = sSql & "and c.brancode=a.brancode and c.vochtype=a.vochtype and c.vochno=a.vochno)-ifnull(a.invdisca,0)+ifnull(a.cartamnt,0) as netamnt "
        sSql = sSql & "from glmast" & sYearTag & " a left join icloca b on b.locacode=a.locacode where a.brancode=@p0 and a.vochtype=@p1 and a.vochno=@p2"
        Dim dtMast As DataTable = getdata(dsnCompType, dsnCompStr, sSql, Val(sBrancode), sVochtype, sVochno)
        Dim sErr As String = RemoveGLLink(sBrancode, sVochtype, sVochno)
        If Len(sErr) > 0 Or dtMast.Rows.Count <= 0 Then Return sErr
        Dim nNet As Double = Val(dtMast.Rows(0)!netamnt)
        Dim nDebit As Double = IIf(sVochtype = "PRT", 0, nNet)
        sSql = "insert into gltran" & sYearTag & "(brancode,vochtype,vochno,tranno,vochdate,acctcode,dramount,cramount,iscancel) "
        sSql = sSql & "values(@p0,@p1,@p2,1,@p3,@p4,@p5,@p6,0),(@p0,@p1,@p2,2,@p3,@p7,@p6,@p5,0)"
        Return exec_sql(dsnCompType, dsnCompStr, sSql, Val(sBrancode), sVochtype, sVochno, dtMast.Rows(0)!vochdate, dtMast.Rows(0)!acctcode, nDebit, nNet - nDebit, dtMast.Rows(0)!corrcode)
    End Function

    ''' <summary>Deletes a document's ledger lines. Returns "" or the error message.</summary>
    Public Function RemoveGLLink(ByVal sBrancode As String, ByVal sVochtype As String, ByVal sVochno As String) As String
        Return exec_sql(dsnCompType, dsnCompStr, "delete from gltran" & sYearTag & " where brancode=@p0 and vochtype=@p1 and vochno=@p2", Val(sBrancode), sVochtype, sVochno)
    End Function
End Module
