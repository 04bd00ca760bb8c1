' Lists the filter, tab, grid and five grid command names for the sales order list screen. Each
' command value matches its constant name.
Namespace SalesOrder.List
Module Constants
#Region "Screen"

#Region "Filters"
Public Const FILTER_DATA As String = "FILTER_DATA"
#End Region
#Region "Tabs"
    Public Const TAB_GRID As String = "Grid"
#End Region
#Region "Grids"
    ''' <summary>
    ''' Shares the text "Grid" with TAB_GRID, but the two are independent constants.
    ''' </summary>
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
    Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"
    
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_VIEWSPAREPARTBUTTON As String = "GRID_VIEWSPAREPARTBUTTON"
    ''' <summary>
    ''' The GRID_VIEW commands follow one pattern: GRID_ prefix, VIEW, the target name, then BUTTON.
    ''' </summary>
    Public Const GRID_VIEWMACHINEBUTTON As String = "GRID_VIEWMACHINEBUTTON"
        Public Const GRID_VIEWANCILLARYEQUIPMENTBUTTON As String = "GRID_VIEWANCILLARYEQUIPMENTBUTTON"

#End Region

#End Region


End Module
End Namespace
