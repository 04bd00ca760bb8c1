' Declares tab, grid and one grid button key, with no FILTER_DATA key.
Namespace DeliveryOption.List
Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
