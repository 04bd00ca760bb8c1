' Holds the string identifiers for the machine details screen: one tab name and seven command
' names. Each command's value is spelled exactly like its constant name.
Namespace Machine.Details
Module Constants
#Region "Screen"
#Region "Tabs"
    Public Const TAB_MAIN As String = "Main"
#End Region
#End Region

#Region "Commands"

#Region "Main"
    Public Const VIEWANCILLARYEQUIPMENTBUTTON As String = "VIEWANCILLARYEQUIPMENTBUTTON"
    Public Const VIEWSPAREPARTBUTTON As String = "VIEWSPAREPARTBUTTON"

    Public Const VIEWISSUEBUTTON As String = "VIEWISSUEBUTTON"
    Public Const VIEWJOBBUTTON As String = "VIEWJOBBUTTON"
    Public Const EDITMACHINEBUTTON As String = "EDITMACHINEBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' Unlike the other commands here, this one carries the MAIN_ prefix, which matches the text of
    ''' TAB_MAIN.
    ''' </summary>
    Public Const MAIN_EDITSUPPLIERBUTTON As String = "MAIN_EDITSUPPLIERBUTTON"
#End Region
    
#End Region 

End Module
End Namespace
