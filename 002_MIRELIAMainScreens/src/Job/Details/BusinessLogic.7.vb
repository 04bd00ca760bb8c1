' Decides whether each editable grid on the job details screen can be accepted, and builds the
' State flags that describe the current job. Each grid has a pair of methods. The grid-level
' IsValid skips grids the user cannot write to or that hold no data, then scans the stored rows
' for an explicit invalid mark. Only if the grid is dirty does it hand the current row to the
' matching RowIsValid, which applies per-row rules and lets deleted rows through before any
' required-value check. GetState reads the same configuration fields plus the current user's role
' and packs them into one State object.
Imports System.Data
Imports CloudStreet
Imports MIRELIA.Common.Extensions
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Grids

Namespace Job.Details
    Partial Public Class BusinessLogic

#Region "Grid validation"
        ''' <summary>
        ''' Grid-level check for the PM service grid, built from stored row flags plus the live
        ''' current row; every other grid-level IsValid below follows the same shape with its own
        ''' columns and RowIsValid.
        ''' </summary>
        Public Function JobPmServiceGrid_IsValid() As Boolean
            With _cfg.Fields

                ' A grid the user cannot write to can never block acceptance, and a grid with no
                ' bound data has nothing to check, so both count as valid before any row is read.
                If Not .JobPmServiceGrid.ControlPermissions.HasWritePermission OrElse .JobPmServiceGrid.Data Is Nothing Then Return True

                ' A row whose IsValid is null makes the comparison yield Nothing, which
                ' GetValueOrDefault turns into False. So only rows explicitly marked False count as
                ' invalid, and unvalidated rows are ignored.
                Dim invalidExists = (From row In .JobPmServiceGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.JobPmServiceGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                ' The result is True only when no stored row is marked invalid and, for a dirty
                ' grid, the current row also passes. For example, a dirty grid with no current row
                ' calls RowIsValid(Nothing), gets False, and the whole grid fails. A clean grid
                ' with no invalid rows returns True without looking at the current row.
                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .JobPmServiceGrid.IsDirty,
                                                     JobPmServiceGrid_RowIsValid(.JobPmServiceGrid.CurrentRow),
                                                     True))
            End With
        End Function

        ''' <summary>
        ''' Row check for the PM service grid: it rejects only a missing row, so any existing row
        ''' passes.
        ''' </summary>
        Public Function JobPmServiceGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid, using the checked-items columns and row check.
        ''' </summary>
        Public Function JobCheckList_ItemsCheckedGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .JobCheckList_ItemsCheckedGrid.ControlPermissions.HasWritePermission OrElse .JobCheckList_ItemsCheckedGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .JobCheckList_ItemsCheckedGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .JobCheckList_ItemsCheckedGrid.IsDirty,
                                                     JobCheckList_ItemsCheckedGrid_RowIsValid(.JobCheckList_ItemsCheckedGrid.CurrentRow),
                                                     True))
            End With
        End Function

        ''' <summary>
        ''' Only a missing row fails here; any other row, deleted or not, is accepted.
        ''' </summary>
        Public Function JobCheckList_ItemsCheckedGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid, applied to the lathe installation grid.
        ''' </summary>
        Public Function MachineInstallation_LatheGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .MachineInstallation_LatheGrid.ControlPermissions.HasWritePermission OrElse .MachineInstallation_LatheGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .MachineInstallation_LatheGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .MachineInstallation_LatheGrid.IsDirty,
                                                     MachineInstallation_LatheGrid_RowIsValid(.MachineInstallation_LatheGrid.CurrentRow),
                                                     True))
            End With
        End Function

        Public Function MachineInstallation_LatheGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid, applied to the machining centre installation grid.
        ''' </summary>
        Public Function MachineInstallation_MachiningCentreGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .MachineInstallation_MachiningCentreGrid.ControlPermissions.HasWritePermission OrElse .MachineInstallation_MachiningCentreGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .MachineInstallation_MachiningCentreGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .MachineInstallation_MachiningCentreGrid.IsDirty,
                                                     MachineInstallation_MachiningCentreGrid_RowIsValid(.MachineInstallation_MachiningCentreGrid.CurrentRow),
                                                     True))
            End With
        End Function

        Public Function MachineInstallation_MachiningCentreGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid; the difference lies in
        ''' AdditionalDemoItemGrid_RowIsValid, which also requires a name.
        ''' </summary>
        Public Function AdditionalDemoItemGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .AdditionalDemoItemGrid.ControlPermissions.HasWritePermission OrElse .AdditionalDemoItemGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .AdditionalDemoItemGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .AdditionalDemoItemGrid.IsDirty,
                                                     AdditionalDemoItemGrid_RowIsValid(.AdditionalDemoItemGrid.CurrentRow),
                                                     True))
            End With
        End Function

        ''' <summary>
        ''' Row check for additional demo items: a deleted row passes whatever its content, while a
        ''' live row must carry a name.
        ''' </summary>
        Public Function AdditionalDemoItemGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                ' The deleted test comes first so that a row being removed is never rejected for a
                ' missing name. CBool of a Nothing value gives False, so a row with no deleted
                ' flag goes on to the name check.
                If CBool(row.ValidationValue(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' Only a Nothing name fails here; any value that is not Nothing, whatever its
                ' content, satisfies the check.
                If row.ValidationValue(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemName) Is Nothing Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid, applied to the demonstrated-items checklist grid.
        ''' </summary>
        Public Function JobCheckList_ItemsDemonstratedGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.HasWritePermission OrElse .JobCheckList_ItemsDemonstratedGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .JobCheckList_ItemsDemonstratedGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .JobCheckList_ItemsDemonstratedGrid.IsDirty,
                                                     JobCheckList_ItemsDemonstratedGrid_RowIsValid(.JobCheckList_ItemsDemonstratedGrid.CurrentRow),
                                                     True))
            End With
        End Function

        Public Function JobCheckList_ItemsDemonstratedGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                ' The deleted test returns True, and so does the fall-through below, so any
                ' non-null row passes this check.
                If CBool(row.ValidationValue(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED)) Then Return True

            End With

            Return True
        End Function

        ''' <summary>
        ''' Same flow as the PM service grid; the operator row check adds a required operator name.
        ''' </summary>
        Public Function JobOperatorGrid_IsValid() As Boolean
            With _cfg.Fields

                If Not .JobOperatorGrid.ControlPermissions.HasWritePermission OrElse .JobOperatorGrid.Data Is Nothing Then Return True

                Dim invalidExists = (From row In .JobOperatorGrid.Data
                                     Where (row.Field(Of Boolean?)(Fields.JobOperatorGrid_Columns.COLUMN_ISVALID.ColumnName) = False).GetValueOrDefault()).Any()

                Return Not invalidExists AndAlso (If(Not invalidExists AndAlso .JobOperatorGrid.IsDirty,
                                                     JobOperatorGrid_RowIsValid(.JobOperatorGrid.CurrentRow),
                                                     True))
            End With
        End Function

        ''' <summary>
        ''' Row check for operators. A missing row fails, a deleted row passes, and a live row fails
        ''' when its operator name is Nothing.
        ''' </summary>
        Public Function JobOperatorGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                ' Checked before the name, so removing an operator row with a blank name does not
                ' mark the grid invalid.
                If CBool(row.ValidationValue(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED)) Then Return True
                If row.ValidationValue(Fields.JobOperatorGrid_Columns.OperatorName) Is Nothing Then Return False

            End With

            Return True
        End Function

#End Region 'Grid validation

#Region "State"
        ''' <summary>
        ''' Builds a fresh State from the current field values each time it is called, so the flags
        ''' reflect whatever the fields hold at that moment rather than a cached snapshot.
        ''' </summary>
        Protected Function GetState() As State
            ' ClosedOrComplete is true for status 4 or 5; status 5 alone is also flagged as
            ' JobStatusID_Closed. InterimPmService covers job types 3 and 4. The status and type
            ' flags are all read from the same JobStatusID and JobTypeID fields, so a job of type
            ' 5 sets JobTypeID_Service regardless of the upgrade box. The role check reads the
            ' shared current-user settings, not a field on this screen.
            With _cfg.Fields
                ' Add and Edit are complements: Add is set for a job with no ID yet and Edit for one
                ' that has an ID. JobTypeID_Service is set for every job of type 5, while
                ' ServiceNotSoftwareUpgrade narrows that to those whose software-upgrade box is
                ' unchecked. NotAdminUser is true for every role other than 1 and 2.
                Return New State(Add:=Not .JobID.HasValue,
                                ClosedOrComplete:=ExactMatch(.JobStatusID, 4) OrElse .JobStatusID = 5,
                                Edit:=.JobID.HasValue,
                                HasNoEngineerUID:=Not .EngineerUID.HasValue,
                                InterimPmService:=ExactMatch(.JobTypeID, 4) OrElse .JobTypeID = 3,
                                IsNewPmService:=ExactMatch(.IsNewPMService, True),
                                IsNotNewPMService:=ExactMatch(.IsNewPMService, False),
                                JobStatusID_Assigned:=ExactMatch(.JobStatusID, 2),
                                JobStatusID_Closed:=ExactMatch(.JobStatusID, 5),
                                JobStatusID_InProgress:=ExactMatch(.JobStatusID, 3),
                                JobStatusID_Unassigned:=ExactMatch(.JobStatusID, 1),
                                JobTypeID_Demonstration:=ExactMatch(.JobTypeID, 2),
                                JobTypeID_Installation:=ExactMatch(.JobTypeID, 1),
                                JobTypeID_Service:=ExactMatch(.JobTypeID, 5),
                                NotAdminUser:=Not (CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRoleID = 1 OrElse
                                           CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRoleID = 2),
                                ServiceNotSoftwareUpgrade:=ExactMatch(.JobTypeID, 5) AndAlso Not .IsSoftwareUpgradeCheckBox.IsChecked)
            End With
        End Function

#End Region 'State

    End Class
End Namespace
