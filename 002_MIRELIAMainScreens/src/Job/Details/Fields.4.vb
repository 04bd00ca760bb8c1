' Groups the grid columns of the Job.Details screens into structures, one per grid, each exposing
' one shared GridColumn property per column. Because every member is Shared, the structures are
' never instantiated; code reads and assigns columns through the type name, such as
' JobPmServiceGrid_Columns.Notes. Shared properties hold Nothing until something assigns them, so
' any code that reads a column must run after it has been set.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Forms

Namespace Job.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' The Fields in this module are generated, do not change them!  If you need a new field, you can add a Partial Class that extends MIRELIA.Main.Screens.Job.Details.Fields
    ''' </summary>
    Friend Structure TimesheetSummaryGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ prefixed properties cover row state and error display: validity, change,
        ''' deletion, error flag, error button and error text. They recur at the top of the other
        ''' grids below, and the lathe grid declares the first four of them here.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' Identifier columns sit beside their display counterparts here, for example EngineerUID
        ''' next to EngineerUserDisplayName.
        ''' </summary>
        Public Shared Property EngineerUID As GridColumn
        Public Shared Property JobEngineerID As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property EngineerUserDisplayName As GridColumn
        Public Shared Property TotalWorkHoursText As GridColumn
        Public Shared Property TotalTravelHoursText As GridColumn
        Public Shared Property IsReportIssuedText As GridColumn
        Public Shared Property AddTimesheetButton As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

    Friend Structure JobPmServiceGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property PMActionID As GridColumn
        Public Shared Property PMSectionID As GridColumn
        Public Shared Property PMSectionName As GridColumn
        Public Shared Property PMLineName As GridColumn
        Public Shared Property PostSeparator29976 As GridColumn
        ''' <summary>
        ''' The action kinds come in pairs of an ActionTypeID column followed by an Is flag column,
        ''' for check-adjust, clean and replace; the further-action kind has only its ID column.
        ''' </summary>
        Public Shared Property CheckAdjustActionTypeID As GridColumn
        Public Shared Property IsCheckAdjust As GridColumn
        Public Shared Property CleanActionTypeID As GridColumn
        Public Shared Property IsClean As GridColumn
        Public Shared Property ReplaceActionTypeID As GridColumn
        Public Shared Property IsReplace As GridColumn
        Public Shared Property FurtherActionTypeID As GridColumn
    End Structure

    Friend Structure JobCheckList_ItemsCheckedGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property JobChecklistID As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property IsChecked As GridColumn
        Public Shared Property ChecklistItemName As GridColumn
    End Structure

    Partial Friend Structure MachineInstallation_LatheGrid_Columns
        ''' <summary>
        ''' The structure is declared Partial, so another declaration of the same structure can add
        ''' more column properties for this grid without editing this one.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
    End Structure

End Class
End Namespace
