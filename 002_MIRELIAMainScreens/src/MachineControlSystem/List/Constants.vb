' Supplies the tab, grid and grid command names for the machine control system list screen. Unlike
' several sibling list modules, it declares no filter constant.
Namespace MachineControlSystem.List
Module Constants
#Region "Screen"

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
    Public Const GRID_EDITMACHINECONTROLSYSTEM_MERGEBUTTON As String = "GRID_EDITMACHINECONTROLSYSTEM_MERGEBUTTON"

    ''' <summary>
    ''' Other list namespaces declare this same name and value, and namespace qualification keeps
    ''' them apart.
    ''' </summary>
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
#End Region


#End Region


End Module
End Namespace
