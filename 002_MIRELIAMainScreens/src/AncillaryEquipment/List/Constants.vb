' Declares filter, tab and grid keys plus two button keys whose values equal their names.
Namespace AncillaryEquipment.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    ''' <summary>
    ''' TAB_GRID and GRID above share "Grid"; these button strings are distinct.
    ''' </summary>
    Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"
    Public Const GRID_EDITSALESORDERLINEBUTTON As String = "GRID_EDITSALESORDERLINEBUTTON"
End Module
End Namespace
