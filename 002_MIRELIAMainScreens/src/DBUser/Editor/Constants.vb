' Declares one string constant, the tab key "Main", for this editor.
Namespace DBUser.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
