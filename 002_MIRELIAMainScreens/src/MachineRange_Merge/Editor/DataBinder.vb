' Loads and saves the data behind the merge screen. RefreshControls fetches the range being
' removed into SCREENDATA.CacheItem, shows its name, and fills the replacement combo from a second
' fetch. Events are suppressed throughout. Main_PreSave and Main_Save run the merge of the current
' range into the selected one. IsDirty is cleared after each load and each successful save, and
' Configuration.Refresh reads it.
Imports CloudStreet.WinForms.Controls.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace MachineRange_Merge.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return a single row. With no ID,
    ''' the cached item is cleared instead.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .MachineRangeID.HasValue Then
                Dim machineRangeCacheItem As CacheItem = APSV.DataLayer.MachineRange.Get(MachineRangeID:=.MachineRangeID)
                If Not machineRangeCacheItem.Success Then
                    Throw New ScreenDataException(machineRangeCacheItem)
                End If
                If Not machineRangeCacheItem.IsSingleRow Then
                    Throw New ScreenDataException(machineRangeCacheItem, True)
                End If
                CacheItem = machineRangeCacheItem
            Else
                CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' Only before the screen is initialised are the controls cleared and the ID taken from
            ' the spawn parameters. Later refreshes keep the current ID, such as the one Main_Save
            ' sets.
            If Not _cfg.IsInitialised Then
                .MachineRangeID = Nothing
                .MachineRangeNameTextBox.Value = Nothing
                .NewMachineRangeIDComboBox.SelectedValue = Nothing

                .MachineRangeID = _cfg.SpawnParameters.MachineRangeID

            End If

            LoadScreenData()

            ' Stops early if an abort is already flagged, leaving the controls unfilled.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            If .MachineRangeID.HasValue Then
                .MachineRangeNameTextBox.Value = CacheItem.GetSingleValue(Of String)(DAL.Silos.MachineRange.Fields.MACHINERANGENAME)
            End If

            ' The Boolean argument is True only when no MachineRangeID is set.
            NewMachineRangeIDComboBox_CACHEITEM = APSV.DataLayer.MachineRange.Get(Not .MachineRangeID.HasValue)
            If Not NewMachineRangeIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(NewMachineRangeIDComboBox_CACHEITEM)
            End If
            ' The combo's values are range IDs and its displayed text is range names.
            .NewMachineRangeIDComboBox.Initialize(NewMachineRangeIDComboBox_CACHEITEM.Data, DAL.Silos.MachineRange.Fields.MACHINERANGEID, DAL.Silos.MachineRange.Fields.MACHINERANGENAME)

            Finally
                ' Runs even when a ScreenDataException escapes, so events are re-enabled on every
                ' path.
                WFSV.IsSuppressEvents = False
            End Try


            ' Not reached when an exception escapes or the abort exit is taken.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function GetScreenSubTitle() As String
        Return CType(_cfg.Fields.MachineRangeNameTextBox.Value, String)
    End Function

#Region " Main Screen Events "

    ''' <summary>
    ''' Error messages are gathered and shown in one box, one per line. Returns True only when none
    ''' were collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        Dim errors As New List(Of String)
        With _cfg.Fields

        End With

        If errors.Count > 0 Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
        End If

        Return errors.Count = 0
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields

            ' Merges the current range into the range selected in the combo.
            Dim processResult As ProcResult = APSV.DataLayer.MachineRange_MergeDuplicate.Execute(.MachineRangeID, .NewMachineRangeIDComboBox.SelectedValue)

            If processResult.Success Then
                'Set the current ID
                .MachineRangeID = processResult.ReturnValue
                'Mime what would typically happen from the binder
                'If we don't, controls do not react, like a non existent combo box would not be activated
                IsDirty = False

            Else
                ' Only non-validation failures are logged, but the user sees the message in every
                ' failure case.
                If processResult.IsNotValidation Then MainForm.LogScreenProcResultError(processResult)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(processResult.UserErrorMessage)
            End If

            ' The row-version flag is copied to the configuration whether or not the merge
            ' succeeded.
            _cfg.HasRowVersionValidation = processResult.HasRowVersionValidation
            Return processResult.Success

        End With
    End Function

#End Region

End Class
End Namespace
