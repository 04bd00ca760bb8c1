' Declares a tab key, a grid key and four button keys. Each button value repeats its constant
' name.
Namespace Issue.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const ISSUEACTIONGRID As String = "IssueActionGrid"

    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    Public Const ADDISSUEBUTTON As String = "ADDISSUEBUTTON"
    Public Const CLOSEISSUEBUTTON As String = "CLOSEISSUEBUTTON"

    ''' <summary>
    ''' Prefixes MAIN_ and ISSUEACTIONGRID_ are the upper-cased "Main" and "IssueActionGrid" values.
    ''' </summary>
    Public Const MAIN_ADDISSUEACTIONBUTTON As String = "MAIN_ADDISSUEACTIONBUTTON"
    Public Const ISSUEACTIONGRID_EDITISSUEACTIONBUTTON As String = "ISSUEACTIONGRID_EDITISSUEACTIONBUTTON"

End Module
End Namespace
