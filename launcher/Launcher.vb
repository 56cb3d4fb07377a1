Imports System.Configuration
Imports System.IO

''' <summary>
''' Stands in for the main program's menu: sets the session values from the config file and opens
''' the purchase receipt form. Arguments: the voucher type (PUR, the default, or PRT) and an
''' optional document number to open.
''' </summary>
Module Launcher
    <STAThread>
    Sub Main(ByVal args() As String)
        For Each sKey As String In ConfigurationManager.AppSettings.AllKeys
            Dim fField = If(GetType(GlobalVariables).GetField(sKey), GetType(DBFunctions).GetField(sKey))
            fField.SetValue(Nothing, Convert.ChangeType(ConfigurationManager.AppSettings(sKey), fField.FieldType))
        Next
        sComponentPath = Path.GetDirectoryName(GetType(Launcher).Assembly.Location)
        sFormpara = If(args.Length > 0, args(0).ToUpper(), "PUR")
        sLinkDoc = If(args.Length > 1, args(1), "")
        ' No licence is held here: the trial ended before the earliest date, so Save refuses
        ' every voucher date.
        sdtqueryiso = "yyyyMMdd"
        sSystChck = Format(Date.MinValue, sdtqueryiso)
        Application.EnableVisualStyles()
        Application.Run(New POUpdtPUR())
    End Sub
End Module
