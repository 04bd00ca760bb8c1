' Loads one machine model and the other models of its range into the merge screen's controls, and
' runs the merge on save. RefreshControls drives loading. On first use it resets the Fields state,
' then calls LoadScreenData to fill the shared SCREENDATA.CacheItem. From that row it copies the
' range id, model number and range name, and it fills the replacement combo from a second query
' keyed by range. Main_PreSave collects validation messages, and Main_Save executes the merge and
' writes the returned id back into Fields, so a later RefreshControls reloads against it.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.WinDockingAndMenuStructure
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace MachineModel_Merge.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Configuration whose Fields hold both the controls and the MachineModelID/MachineRangeID
        ''' values that every method here reads and writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared at construction, after a RefreshControls that completes, and after a successful
        ''' save; nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            IsDirty = False 'No changes yet
        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem with the single row for Fields.MachineModelID, or clears it
        ''' when there is no id, so callers may read columns from it only while an id is set. A
        ''' failed query throws; a query that succeeds but does not return exactly one row throws
        ''' with the second flag True.
        ''' </summary>
        Private Sub LoadScreenData()

            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt

            With _cfg.Fields
                'Load default data for MachineModel_MergeEditor
                If .MachineModelID.HasValue Then
                    Dim modelCacheItem As CacheItem = APSV.DataLayer.MachineModel.Get(Nothing, False, .MachineModelID, Nothing)
                    If Not modelCacheItem.Success Then _
                        Throw New ScreenDataException(modelCacheItem, False, False)
                    If Not modelCacheItem.IsSingleRow Then _
                        Throw New ScreenDataException(modelCacheItem, True, False)
                    SCREENDATA.CacheItem = modelCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls() 'DataBind
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt
            With _cfg.Fields

                ' Events are suppressed while controls are set in code; the Finally restores them
                ' even when a query throws, and the early exit below also resets them.
                Settings.WFSV.IsSuppressEvents = True
                Try

                ' Before initialisation all state is cleared and the model id comes from the spawn
                ' parameters, so LoadScreenData queries the model the screen was opened for; once
                ' initialised, the current Fields.MachineModelID is reused, for example the id
                ' returned by Main_Save.
                If Not _cfg.IsInitialised Then
                    .MachineModelID = Nothing
                    .MachineRangeID = Nothing
                    .MachineModelNumberTextBox.Value = Nothing
                    .MachineRangeNameTextBox.Value = Nothing
                    .NewMachineModelIDComboBox.SelectedValue = Nothing
                    .MachineModelID = _cfg.SpawnParameters.MachineModelID
                End If
                LoadScreenData()

                ' Aborting leaves controls unbound and IsDirty unchanged.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' These three reads are guarded by the model id because LoadScreenData only sets
                ' CacheItem when the id has a value; with no id the values keep whatever they held
                ' before.
                If .MachineModelID IsNot Nothing Then _
                    .MachineRangeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.MachineModel.Fields.MACHINERANGEID, True)
                If .MachineModelID IsNot Nothing Then _
                    .MachineModelNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.MachineModel.Fields.MACHINEMODELNUMBER, True)
                If .MachineModelID IsNot Nothing Then _
                    .MachineRangeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.MachineModel.Fields.MACHINERANGENAME, True)

                ' The replacement combo is enabled only when a range is known and then lists that
                ' range's models, with MACHINEMODELID as value and MACHINEMODELNUMBER as text; the
                ' second argument to Get is True only when no model id is loaded. Without a range
                ' the combo turns read-only and keeps its earlier items.
                If .MachineRangeID IsNot Nothing Then

                    .NewMachineModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.NewMachineModelIDComboBox_CACHEITEM = APSV.DataLayer.MachineModel.Get(Nothing, .MachineModelID Is Nothing, Nothing, .MachineRangeID)
                    If Not SCREENDATA.NewMachineModelIDComboBox_CACHEITEM.Success Then _
                        Throw New ScreenDataException(SCREENDATA.NewMachineModelIDComboBox_CACHEITEM, False, False)
                    .NewMachineModelIDComboBox.Initialize(SCREENDATA.NewMachineModelIDComboBox_CACHEITEM.Data, Silos.MachineModel.Fields.MACHINEMODELID, Silos.MachineModel.Fields.MACHINEMODELNUMBER)
                Else
                    .NewMachineModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                Finally
                    Settings.WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when binding finishes without an exception.
                Me.IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt

        End Sub

        Public Function GetScreenSubTitle() As String
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt

            With _cfg.Fields
                Return CStr(.MachineModelNumberTextBox.Value)
            End With

        End Function

        ''' <summary>
        ''' Gathers messages into errors, shows them together one per line, and returns True only
        ''' when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt

            With _cfg.Fields
                Dim errors As New List(Of String)

                If errors.Count > 0 Then _
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

                Return errors.Count = 0

            End With

        End Function

        ''' <summary>
        ''' Merges the loaded model using the combo's SelectedValue. On success
        ''' Fields.MachineModelID becomes the returned value and IsDirty clears; on failure the user
        ''' always sees the error text, and only non-validation failures are logged.
        ''' </summary>
        Public Function Main_Save() As Boolean
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.txt

            With _cfg.Fields
                Dim result As ProcResult

                result = APSV.DataLayer.MachineModel_MergeDuplicate.Execute(.MachineModelID, .NewMachineModelIDComboBox.SelectedValue)
                If result.Success Then
                    .MachineModelID = result.ReturnValue
                    Me.IsDirty = False
                Else

                    If result.IsNotValidation Then _
                        MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

                End If

                ' Copied whether or not the save succeeded, so the configuration reflects the
                ' latest attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function

    End Class

End Namespace
