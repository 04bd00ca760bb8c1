' Declares filter, tab and grid keys and four button keys. Each button value equals its constant
' name, and TAB_GRID and GRID both hold "Grid".
Namespace DBUser.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDDBUSERBUTTON As String = "ADDDBUSERBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' GRID_ names a button bound to the grid; the two unprefixed buttons are not.
    ''' </summary>
    Public Const GRID_RESETPASSWORDBUTTON As String = "GRID_RESETPASSWORDBUTTON"
    Public Const GRID_EDITDBUSERBUTTON As String = "GRID_EDITDBUSERBUTTON"

End Module
End Namespace
