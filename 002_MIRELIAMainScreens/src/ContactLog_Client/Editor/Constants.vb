' Declares the tab key "Main" and one button key prefixed with MAIN_.
Namespace ContactLog_Client.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const MAIN_COMPLETECONTACTLOGBUTTON As String = "MAIN_COMPLETECONTACTLOGBUTTON"
End Module
End Namespace
