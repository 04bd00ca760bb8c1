' Names the filter, tab, grid and grid command identifiers for the machine list screen. Every
' value copies its constant name except TAB_GRID and GRID, which both hold "Grid".
Namespace Machine.List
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
    ''' Holds the same text as TAB_GRID but is a separate constant, so editing one leaves the other
    ''' unchanged.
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
    
        ''' <summary>
        ''' Both export commands sit in the Grid region but, like the add command, have no GRID_
        ''' prefix.
        ''' </summary>
        Public Const EXPORTMACHINEREPORTBUTTON As String = "EXPORTMACHINEREPORTBUTTON"
        Public Const EXPORTMACHINEEXPORTREPORTBUTTON As String = "EXPORTMACHINEEXPORTREPORTBUTTON"

    Public Const GRID_EDITMACHINEBUTTON As String = "GRID_EDITMACHINEBUTTON"
#End Region


#End Region


End Module
End Namespace
