''' <summary>
''' Session values. The main program (here the launcher) sets them before it opens a form.
''' </summary>
Public Module GlobalVariables
    ' Folder of the component DLLs; the form's title shows this DLL's time.
    Public sComponentPath As String = ""
    Public sMenudesc As String = ""
    Public sCompName As String = ""
    Public sUserId As String = ""
    ' One character a right: add, edit, delete, print; "1" grants it.
    Public sAccess As String = ""
    ' The voucher type the menu opens the form for: PUR or PRT.
    Public sFormpara As String = ""
    Public sDTDefaultFMT As String = "yyyy-MM-dd"
    Public snoofbranches As Integer = 1
    Public sBranCode As String = ""
    ' A document number to open with the form; blank opens it empty.
    Public sLinkDoc As String = ""
    ' Suffix of the year's tables; blank for the current year.
    Public sYearTag As String = ""
    ' 1 or more: documents whose stock is consumed cannot be edited or cancelled.
    Public sStockCheck As Integer = 0
    ' End of the trial, in sdtqueryiso format; a voucher dated on or after it is refused.
    Public sSystChck As String = ""
    Public sdtqueryiso As String = "yyyyMMdd"
    Public sDtQuery As String = "yyyy-MM-dd"
    Public scompnameprint As String = ""
    Public sCompaddr As String = ""
    Public sComptelno As String = ""
    Public sCompUrl As String = ""
    Public sCompemailid As String = ""
    Public sCompgstno As String = ""
    Public sCompntnno As String = ""
    ' A list dialog's answer: sHelpSele is True when a row was picked, sHelpText its code.
    Public sHelpSele As Boolean = False
    Public sHelpText As String = ""
    Public mCurrDate As Date = Today
End Module

Public Enum enumAddMode
    modeAddNew = 1
End Enum
