' Defines the main tab name and one main-tab command for the sales order line editor screen.
Namespace SalesOrderLine.Editor
Module Constants
#Region "Screen"

#Region "Tabs"
    Public Const TAB_MAIN As String = "Main"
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
    ''' <summary>
    ''' The MAIN_ prefix matches the text of TAB_MAIN, marking this command as belonging to that
    ''' tab.
    ''' </summary>
    Public Const MAIN_EDITPARTBUTTON As String = "MAIN_EDITPARTBUTTON"
#End Region

#End Region


End Module
End Namespace
