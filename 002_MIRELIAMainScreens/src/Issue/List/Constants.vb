' Declares filter, tab and grid keys and four button keys. Each button value equals its constant
' name, and TAB_GRID and GRID share "Grid".
Namespace Issue.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDISSUEBUTTON As String = "ADDISSUEBUTTON"
    ''' <summary>
    ''' GRID_ keys tie a button to the grid; ADDISSUEBUTTON has no prefix.
    ''' </summary>
    Public Const GRID_EDITISSUEBUTTON As String = "GRID_EDITISSUEBUTTON"
    Public Const GRID_ADDSERVICEBUTTON As String = "GRID_ADDSERVICEBUTTON"
    Public Const GRID_EDITJOBBUTTON As String = "GRID_EDITJOBBUTTON"


End Module
End Namespace
