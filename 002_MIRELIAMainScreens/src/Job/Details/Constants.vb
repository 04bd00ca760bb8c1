' Declares key strings for six tabs, eight grids and fifteen buttons. Tab and grid values are
' mixed-case words whose upper-case forms equal their constant names, e.g.
' "MachineInstallation_LatheGrid" gives MACHINEINSTALLATION_LATHEGRID. Each button value repeats
' its constant name.
Namespace Job.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAB_MACHINE As String = "Machine"

    Public Const TAB_JOBPMSERVICE As String = "JobPmService"
    Public Const TAB_INSTALLATION As String = "Installation"
    Public Const TAB_DEMONSTRATION As String = "Demonstration"

    Public Const TAB_MACHINEISSUE As String = "MachineIssue"

    Public Const TAB_SERVICE As String = "Service"

    ''' <summary>
    ''' Grid values keep their underscores, so JOBCHECKLIST_ITEMSCHECKEDGRID upper-cases
    ''' "JobCheckList_ItemsCheckedGrid" exactly.
    ''' </summary>
    Public Const TIMESHEETSUMMARYGRID As String = "TimesheetSummaryGrid"

    Public Const JOBPMSERVICEGRID As String = "JobPmServiceGrid"


    Public Const JOBCHECKLIST_ITEMSCHECKEDGRID As String = "JobCheckList_ItemsCheckedGrid"

    Public Const MACHINEINSTALLATION_LATHEGRID As String = "MachineInstallation_LatheGrid"
    Public Const MACHINEINSTALLATION_MACHININGCENTREGRID As String = "MachineInstallation_MachiningCentreGrid"

    Public Const ADDITIONALDEMOITEMGRID As String = "AdditionalDemoItemGrid"
    Public Const JOBCHECKLIST_ITEMSDEMONSTRATEDGRID As String = "JobCheckList_ItemsDemonstratedGrid"

    Public Const JOBOPERATORGRID As String = "JobOperatorGrid"
    Public Const MACHINEISSUEGRID As String = "MachineIssueGrid"


    ''' <summary>
    ''' CLOSEJOBBUTTON has no prefix, while each later button starts with an upper-cased tab or grid
    ''' value plus an underscore, such as MAIN_, TIMESHEETSUMMARYGRID_ or SERVICE_.
    ''' </summary>
    Public Const CLOSEJOBBUTTON As String = "CLOSEJOBBUTTON"

    Public Const MAIN_VIEWTIMESHEETBUTTON As String = "MAIN_VIEWTIMESHEETBUTTON"
    Public Const MAIN_ADDJOBENGINEERBUTTON As String = "MAIN_ADDJOBENGINEERBUTTON"

    Public Const TIMESHEETSUMMARYGRID_ADDTIMESHEETBUTTON As String = "TIMESHEETSUMMARYGRID_ADDTIMESHEETBUTTON"
    Public Const TIMESHEETSUMMARYGRID_DELETEBUTTON As String = "TIMESHEETSUMMARYGRID_DELETEBUTTON"

    Public Const ADDITIONALDEMOITEMGRID_DELETEBUTTON As String = "ADDITIONALDEMOITEMGRID_DELETEBUTTON"
    Public Const JOBCHECKLIST_ITEMSDEMONSTRATEDGRID_DELETEBUTTON As String = "JOBCHECKLIST_ITEMSDEMONSTRATEDGRID_DELETEBUTTON"

    Public Const JOBOPERATORGRID_DELETEBUTTON As String = "JOBOPERATORGRID_DELETEBUTTON"

    ''' <summary>
    ''' MACHINEISSUE_ comes from the "MachineIssue" tab and MACHINEISSUEGRID_ from the
    ''' "MachineIssueGrid" grid. The two ADDISSUEACTION_ADDBUTTON keys differ only by that GRID, so
    ''' they stay distinct strings.
    ''' </summary>
    Public Const MACHINEISSUE_ADDISSUEACTION_ADDBUTTON As String = "MACHINEISSUE_ADDISSUEACTION_ADDBUTTON"
    Public Const MACHINEISSUEGRID_EDITISSUEBUTTON As String = "MACHINEISSUEGRID_EDITISSUEBUTTON"
    Public Const MACHINEISSUEGRID_EDITISSUEACTIONBUTTON As String = "MACHINEISSUEGRID_EDITISSUEACTIONBUTTON"
    Public Const MACHINEISSUEGRID_ADDISSUEACTION_ADDBUTTON As String = "MACHINEISSUEGRID_ADDISSUEACTION_ADDBUTTON"

    ''' <summary>
    ''' The SERVICE_ prefix is the upper-cased "Service" tab value.
    ''' </summary>
    Public Const SERVICE_JOBCOMPLETEBUTTON As String = "SERVICE_JOBCOMPLETEBUTTON"
    Public Const SERVICE_ISSUEREPORTBUTTON As String = "SERVICE_ISSUEREPORTBUTTON"

End Module
End Namespace
