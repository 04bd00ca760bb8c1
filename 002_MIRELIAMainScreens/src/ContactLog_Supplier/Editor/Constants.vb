' Declares the same two keys, with the same values, as the client contact log editor.
Namespace ContactLog_Supplier.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const MAIN_COMPLETECONTACTLOGBUTTON As String = "MAIN_COMPLETECONTACTLOGBUTTON"
End Module
End Namespace
