' Declares filter, tab and grid keys and four button keys; TAB_GRID and GRID share the value
' "Grid".
Namespace Client.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"
    Public Const EXPORTCLIENTREPORTBUTTON As String = "EXPORTCLIENTREPORTBUTTON"
    Public Const EXPORTCLIENTLISTREPORTBUTTON As String = "EXPORTCLIENTLISTREPORTBUTTON"
    ''' <summary>
    ''' The GRID_ prefix is the upper-cased "Grid" value, so this is the only button key here tied
    ''' to the grid.
    ''' </summary>
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"

End Module
End Namespace
