' Holds the title and the single grid select command for the part selector screen.
Namespace Part.Selector
Module Constants
#Region "Screen"

#Region "Siloes"

    ''' <summary>
    ''' Unlike every other constant here, its value is a phrase with spaces rather than a copy of
    ''' its name.
    ''' </summary>
    Public Const SILO_TITLE As String = "Select Part Selection"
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

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

#End Region


#End Region

End Module
End Namespace
