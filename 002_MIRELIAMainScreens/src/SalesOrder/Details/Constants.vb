' Names the three tabs, one grid and the commands of the sales order details screen. Command names
' are prefixed by the tab or grid they belong to, except the main-tab commands, which have no
' prefix. Each value equals its constant name.
Namespace SalesOrder.Details
Module Constants
#Region "Screen"

#Region "Tabs"
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_MACHINE As String = "Machine"
    Public Const TAB_SALESORDERLINE As String = "SalesOrderLine"
#End Region

#Region "Grids"
    ''' <summary>
    ''' Its value, "SalesOrderLineGrid", differs from the plain "Grid" used by list screens, and the
    ''' SALESORDERLINEGRID_ prefix below refers to it.
    ''' </summary>
    Public Const SALESORDERLINEGRID As String = "SalesOrderLineGrid"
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

#Region "Main"
    Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"
    Public Const CANCELSALESORDERBUTTON As String = "CANCELSALESORDERBUTTON"
    Public Const CONFIRMSALESORDERBUTTON As String = "CONFIRMSALESORDERBUTTON"
    Public Const ISSUEREQUISITIONBUTTON As String = "ISSUEREQUISITIONBUTTON"
    Public Const ISSUEQUOTATIONBUTTON As String = "ISSUEQUOTATIONBUTTON"
#End Region

#Region "Machine"
    ''' <summary>
    ''' The MACHINE_ prefix ties this command to the tab whose text is "Machine".
    ''' </summary>
    Public Const MACHINE_EDITSUPPLIERBUTTON As String = "MACHINE_EDITSUPPLIERBUTTON"
#End Region

#Region "Salesorderline"
    Public Const SALESORDERLINE_ADDSALESORDERLINEBUTTON As String = "SALESORDERLINE_ADDSALESORDERLINEBUTTON"
#End Region

#Region "Salesorderlinegrid"
    ''' <summary>
    ''' Prefixed by the grid name rather than the tab name, so it is kept separate from the tab's
    ''' add command above.
    ''' </summary>
    Public Const SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON As String = "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON"
#End Region
#End Region


End Module
End Namespace
