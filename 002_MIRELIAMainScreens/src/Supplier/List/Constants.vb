' Supplies the filter, tab, grid and grid command names for the supplier list screen.
Namespace Supplier.List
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
    ''' The add command has no GRID_ prefix, although it shares the Grid region with the edit
    ''' command.
    ''' </summary>
    Public Const ADDSUPPLIERBUTTON As String = "ADDSUPPLIERBUTTON"
    Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"
#End Region


#End Region


End Module
End Namespace
