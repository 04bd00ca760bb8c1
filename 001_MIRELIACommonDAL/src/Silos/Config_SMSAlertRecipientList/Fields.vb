Namespace Silos.Config_SMSAlertRecipientList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
End Module
End Namespace
