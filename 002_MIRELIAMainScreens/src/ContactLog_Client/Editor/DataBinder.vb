Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace ContactLog_Client.Editor

    ''' <summary>
    ''' Moves data between the data layer and Fields. It loads the log row and the combo lists on
    ''' refresh, saves or deletes the entry, and tracks IsDirty, which Refresh checks before
    ''' reloading.
    ''' </summary>
    Public Class DataBinder

        'Members
        Private ReadOnly _cfg As Configuration

        'Properties
        Public Property IsDirty As Boolean = False

        'Methods
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#Region "Refresh Methods"
        ''' <summary>
        ''' With no ContactLogID the entry is new, and CacheItem is cleared. Later code therefore
        ''' reads the row only when ContactLogID has a value.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' An existing entry must load exactly one row; failure or a wrong row count throws
                ' ScreenDataException, which makes Refresh abort and close the screen.
                If .ContactLogID.HasValue Then
                    ' The row is looked up by ContactLogID alone, with every other argument
                    ' Nothing.
                    Dim cacheItem As CacheItem = APSV.DataLayer.ContactLog.Get(Nothing, Nothing, .ContactLogID, Nothing)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    ' Stored in SCREENDATA, where RefreshControls reads every field of the entry
                    ' from it.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Runs in order: suppress events, set the IDs, load the row, apply the client and contact,
        ''' fill the three combo lists, then the entry's values.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' The assignments below then do not run the handlers wired by Controller.
                WFSV.IsSuppressEvents = True
                Try

                ' Fields are cleared and the IDs taken from the spawn parameters only on first load.
                ' Later refreshes keep the ContactLogID set by a save.
                If Not _cfg.IsInitialised Then
                    .ContactLogID = Nothing
                    .ClientID = Nothing

                    .ClientNameTextBox.Value = Nothing
                    .ContactIDComboBox.SelectedValue = Nothing
                    .SubjectTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .ActionDateDatePicker.Value = Nothing
                    .ActionByUIDComboBox.SelectedValue = Nothing
                    .ActionPriorityIDComboBox.SelectedValue = Nothing
                    .CompletedDateTimeDateTimePicker.Value = Nothing
                    .CompletedByUIDComboBox.SelectedValue = Nothing

                    ' For a new entry ContactLogID comes in as Nothing, and ClientID from the
                    ' spawn parameters decides the client.
                    .ContactLogID = _cfg.SpawnParameters.ContactLogID
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                LoadScreenData()
                ' The Finally block clears suppression too, so this early exit leaves events
                ' enabled either way.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' An existing entry belongs to the client of its row. The client's name and its
                ' contacts come with the client.
                If .ContactLogID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.CLIENTID)
                ' The contact is captured before the client handler runs and applied again after
                ' it. For an existing entry it comes from the row; for a new one it is whatever
                ' the combo held.
                Dim contactID As Integer? = If(.ContactLogID.HasValue, SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.CONTACTID), .ContactIDComboBox.SelectedValue)
                ' Called directly because events are suppressed. Suppression is then set again, so
                ' the remaining assignments stay quiet whatever the handler left the flag as.
                _cfg.BusinessLogic.ClientID_TextChanged(Nothing, Nothing)
                WFSV.IsSuppressEvents = True
                .ContactIDComboBox.SelectedValue = contactID

                ' A new entry is offered the active users only.
                SCREENDATA.ActionByUIDComboBox_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(Not .ContactLogID.HasValue, False, False)
                If Not SCREENDATA.ActionByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ActionByUIDComboBox_CACHEITEM)
                .ActionByUIDComboBox.Initialize(SCREENDATA.ActionByUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                ' The completed-by list is fetched separately, with the same arguments as the
                ' action-by list.
                SCREENDATA.CompletedByUIDComboBox_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(Not .ContactLogID.HasValue, False, False)
                If Not SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CompletedByUIDComboBox_CACHEITEM)
                .CompletedByUIDComboBox.Initialize(SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = APSV.DataLayer.ActionPriority.Get()
                If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)
                .ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data, Silos.ActionPriority.Fields.ACTIONPRIORITYID, Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)

                ' These are filled only for an existing entry. On first load a new entry keeps the
                ' Nothing values set above; on later refreshes it keeps what the user entered.
                If .ContactLogID.HasValue Then .SubjectTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ContactLog.Fields.SUBJECT)
                If .ContactLogID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ContactLog.Fields.NOTES)
                If .ContactLogID.HasValue Then .ActionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ContactLog.Fields.ACTIONDATE)
                If .ContactLogID.HasValue Then .ActionByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.ACTIONBYUID)
                If .ContactLogID.HasValue Then .ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.ACTIONPRIORITYID)
                If .ContactLogID.HasValue Then .CompletedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ContactLog.Fields.COMPLETEDDATETIME)
                If .ContactLogID.HasValue Then .CompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.COMPLETEDBYUID)
                ' The loaded dates count as unchanged text, so leaving them untouched fills in no
                ' defaults.
                .ActionDateDatePicker.InitialValue = .ActionDateDatePicker.Value
                .CompletedDateTimeDateTimePicker.InitialValue = .CompletedDateTimeDateTimePicker.Value

                Finally
                    ' Runs even when a ScreenDataException is thrown, so the screen is never left
                    ' with events suppressed.
                    WFSV.IsSuppressEvents = False
                End Try
                ' Values just loaded count as unchanged.
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub
#End Region

#Region "Save Methods"
        ''' <summary>
        ''' Returns True only when no message was collected. Any messages are shown together in one
        ''' box, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' ContactLogID is Nothing for a new entry. The returned value becomes the ID, so
                ' later saves and refreshes work on that same row.
                Dim procResult As ProcResult = APSV.DataLayer.ContactLog_Client.Save(.ActionByUIDComboBox.SelectedValue, .ActionDateDatePicker.Value, .ActionPriorityIDComboBox.SelectedValue, .ClientID, .CompletedByUIDComboBox.SelectedValue, .CompletedDateTimeDateTimePicker.Value, .ContactIDComboBox.SelectedValue, .ContactLogID, .NotesTextBox.Value, .SubjectTextBox.Value)
                If procResult.Success Then
                    .ContactLogID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' The row-version flag is copied whether the save succeeded or not.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function

        ''' <summary>
        ''' Deletes by the current ContactLogID. On failure it mirrors Main_Save: only
        ''' non-validation failures are logged, and the message is always shown.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim procResult = APSV.DataLayer.ContactLog.Delete(_cfg.Fields.ContactLogID)
            If procResult.Success Then Return True

            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            Return False
        End Function
#End Region

    End Class

End Namespace
