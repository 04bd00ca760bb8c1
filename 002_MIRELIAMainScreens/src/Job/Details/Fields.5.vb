' Holds one structure of GridColumn slots for each grid on the job details screen, so other code
' can reach a grid's columns by member name. Every property is Shared, so each structure works as
' a single registry for the whole process: there is one value per column, whatever instances
' exist, and all code in the assembly sees the same object. The properties have no initializers,
' so they read Nothing until assigned, and a column reference must be stored before any code reads
' it. Most structures begin with the same six row-state columns and follow them with the grid's
' own data columns.
Imports CloudStreet.WinForms.Controls.Grids

Namespace Job.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Grids"


#End Region

#Region "Columns"

#Region "Machine Installation Grid Columns"


    Partial Friend Structure MachineInstallation_LatheGrid_Columns
        ''' <summary>
        ''' The lathe structure is declared Partial, so its members may be spread over several
        ''' declarations. Here it declares only the error button and error text columns, not the
        ''' other four state columns the machining-centre structure has.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' These four identifier columns are kept apart from the key name and value pair declared
        ''' below them.
        ''' </summary>
        Public Shared Property MachineID As GridColumn
        Public Shared Property MachineInstallationID As GridColumn
        Public Shared Property MachineInstallationKeyID As GridColumn
        Public Shared Property MachineInstallationTypeID As GridColumn

        Public Shared Property MachineInstallationKeyName As GridColumn
        Public Shared Property MachineInstallationValue As GridColumn
    End Structure

    ''' <summary>
    ''' Uses the same data column names as the lathe structure, so code written for one grid can
    ''' name the other grid's matching columns the same way.
    ''' </summary>
    Friend Structure MachineInstallation_MachiningCentreGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property MachineID As GridColumn
        Public Shared Property MachineInstallationID As GridColumn
        Public Shared Property MachineInstallationKeyID As GridColumn
        Public Shared Property MachineInstallationTypeID As GridColumn

        Public Shared Property MachineInstallationKeyName As GridColumn
        Public Shared Property MachineInstallationValue As GridColumn
    End Structure

#End Region

#Region "Additional Demo Item Grid Columns"


    ''' <summary>
    ''' Each row has its own ID and the owning JobID, and DeleteButton is a separate column from the
    ''' six state columns.
    ''' </summary>
    Friend Structure AdditionalDemoItemGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property AdditionalDemoItemID As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property AdditionalDemoItemName As GridColumn

        Public Shared Property DeleteButton As GridColumn
    End Structure

    ''' <summary>
    ''' Adds IsActive and IsChecked flags next to each checklist row's ID, job and item name.
    ''' </summary>
    Friend Structure JobCheckList_ItemsDemonstratedGrid_Columns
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
        Public Shared Property DeleteButton As GridColumn
    End Structure

    ''' <summary>
    ''' Ties operators to a job through the JobID and OperatorID pair, with OperatorName and a
    ''' DeleteButton column alongside.
    ''' </summary>
    Friend Structure JobOperatorGrid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property JobID As GridColumn
        Public Shared Property OperatorID As GridColumn
        Public Shared Property OperatorName As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
#End Region

#End Region


End Class
End Namespace
