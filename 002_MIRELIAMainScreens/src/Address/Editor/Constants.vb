' Declares the tab key "Main" and one button key whose value equals its name.
Namespace Address.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const MAIN_EXTPOSTCODEMAPBUTTON As String = "MAIN_EXTPOSTCODEMAPBUTTON"

End Module
End Namespace
