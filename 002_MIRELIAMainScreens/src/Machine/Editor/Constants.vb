' Defines only the main tab name for the machine editor screen. The module has no access modifier,
' so it defaults to Friend and its constants stay inside this assembly.
Namespace Machine.Editor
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

#End Region


End Module
End Namespace
