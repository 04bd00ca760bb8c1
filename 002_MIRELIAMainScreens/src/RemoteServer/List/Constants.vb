' Supplies the tab, grid and grid command names for the remote server list screen, with no filter
' constant.
Namespace RemoteServer.List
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
    ''' The add command has no GRID_ prefix, although it is grouped with the grid's edit command.
    ''' </summary>
    Public Const ADDREMOTESERVERBUTTON As String = "ADDREMOTESERVERBUTTON"
    
    Public Const GRID_EDITREMOTESERVERBUTTON As String = "GRID_EDITREMOTESERVERBUTTON"
    
#End Region


#End Region


End Module
End Namespace
