''' <summary>
''' The finder of documents not yet invoiced: the uncancelled documents of the type in vochtype,
''' in the branch in brancode, that are still OPEN. The pick comes back as in HelpList.
''' </summary>
Public Class FindUnInvoiced
    Inherits HelpList

    Friend WithEvents vochtype As New TextBox With {.Visible = False}
    Friend WithEvents brancode As New TextBox With {.Visible = False}

    Public Sub New()
        MyBase.New("Find", "select vochno as Code,vochdate as Date,corrcode as Vendor,prtyname as Name,locadesc as Store from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 and (iscancel is null or iscancel<=0) and docstatus='OPEN' order by vochno", "")
        Controls.Add(vochtype)
        Controls.Add(brancode)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Text = "Find " & vochtype.Text & " - branch " & brancode.Text
        mValues = New Object() {Val(brancode.Text), vochtype.Text}
        MyBase.OnLoad(e)
    End Sub
End Class
