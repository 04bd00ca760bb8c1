' Provides the tab and grid names and one delete command for the title list screen, with no filter
' constant.
Namespace Title.List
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
    ''' <summary>
    ''' The only command in this module; its name and value match those in other list namespaces.
    ''' </summary>
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
#End Region


#End Region


End Module
End Namespace
