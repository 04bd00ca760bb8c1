' Declares filter, tab and grid keys plus two button keys whose values equal their names.
Namespace Job.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDJOBBUTTON As String = "ADDJOBBUTTON"
    Public Const GRID_EDITJOBBUTTON As String = "GRID_EDITJOBBUTTON"

End Module
End Namespace
