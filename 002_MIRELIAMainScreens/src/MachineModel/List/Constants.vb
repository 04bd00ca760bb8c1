' Gives the filter, tab, grid and grid command names for the machine model list screen. Each
' command value matches its constant name letter for letter.
Namespace MachineModel.List
Module Constants
#Region "Screen"

#Region "Filters"
Public Const FILTER_DATA As String = "FILTER_DATA"
#End Region
#Region "Tabs"
    Public Const TAB_GRID As String = "Grid"
#End Region
#Region "Grids"
    Public Const GRID As String = "Grid"
#End Region
#End Region


#Region "API"

#End Region


#Region "Services"

#End Region


#Region "Queries"

#End Region


#Region "Triggers"

#End Region


#Region "Banners"

#End Region

#Region "Variables"

#End Region

#Region "Crud"
#Region "Parameters"

#End Region

#End Region


#Region "Commands"

#Region "Grid"
    ''' <summary>
    ''' The value keeps the full name, including the _MERGE segment, so renaming the constant does
    ''' not change the text.
    ''' </summary>
    Public Const GRID_EDITMACHINEMODEL_MERGEBUTTON As String = "GRID_EDITMACHINEMODEL_MERGEBUTTON"
    
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
#End Region


#End Region


End Module
End Namespace
