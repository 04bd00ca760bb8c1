Namespace Login_Instance.Editor
Module Constants
    ''' <summary>
    ''' Declares one string constant, the tab key "Main", for this editor.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
