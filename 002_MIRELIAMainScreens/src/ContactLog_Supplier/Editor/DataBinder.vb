Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace ContactLog_Supplier.Editor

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
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' An existing entry must load exactly one row. Failure or a wrong row count throws
                ' ScreenDataException, which makes Refresh abort and close the screen.
                If .ContactLogID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.ContactLog.Get(ContactLogID:= .ContactLogID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Loads a user list into one of the user combo boxes: active users only for a new entry.
        ''' </summary>
        Private Function LoadUserCombo(combo As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox) As CacheItem
            Dim cacheItem As CacheItem = APSV.DataLayer.DBUser_SimpleList.Get(_cfg.Fields.ContactLogID Is Nothing)
            If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
            combo.Initialize(cacheItem.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
            Return cacheItem
        End Function

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while controls are filled from data. Every exit, thrown or
                ' not, turns them back on.
                WFSV.IsSuppressEvents = True
                Try

                ' Fields are cleared and the IDs are taken from the spawn parameters only on first
                ' load. Later refreshes keep the ContactLogID set by a save.
                If Not _cfg.IsInitialised Then ' Initialisation
                    .SupplierID = Nothing
                    .ContactLogID = Nothing

                    .SubjectTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .ActionDateDatePicker.Value = Nothing
                    .CompletedDateTimeDateTimePicker.Value = Nothing

                    .ContactLogID = _cfg.SpawnParameters.ContactLogID
                End If

                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' An existing entry takes its supplier from its row, a new one from the spawn
                ' parameters.
                If .ContactLogID.HasValue Then
                    .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.SUPPLIERID)
                ElseIf Not _cfg.IsInitialised Then
                    .SupplierID = _cfg.SpawnParameters.SupplierID
                End If
                ' Loads the supplier's name and its contact list.
                _cfg.BusinessLogic.SupplierID_TextChanged(Nothing, Nothing)
                WFSV.IsSuppressEvents = True

                SCREENDATA.ActionByUIDComboBox_CACHEITEM = LoadUserCombo(.ActionByUIDComboBox)
                SCREENDATA.CompletedByUIDComboBox_CACHEITEM = LoadUserCombo(.CompletedByUIDComboBox)
                SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = APSV.DataLayer.ActionPriority.Get()
                If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)
                .ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data, Silos.ActionPriority.Fields.ACTIONPRIORITYID, Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)

                If .ContactLogID.HasValue Then
                    With SCREENDATA.CacheItem
                        _cfg.Fields.ContactIDComboBox.SelectedValue = .GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.CONTACTID)
                        _cfg.Fields.SubjectTextBox.Value = .GetSingleValue(Of String)(Silos.ContactLog.Fields.SUBJECT)
                        _cfg.Fields.NotesTextBox.Value = .GetSingleValue(Of String)(Silos.ContactLog.Fields.NOTES)
                        _cfg.Fields.ActionDateDatePicker.Value = .GetSingleValue(Of Date?)(Silos.ContactLog.Fields.ACTIONDATE)
                        _cfg.Fields.ActionByUIDComboBox.SelectedValue = .GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.ACTIONBYUID)
                        _cfg.Fields.ActionPriorityIDComboBox.SelectedValue = .GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.ACTIONPRIORITYID)
                        _cfg.Fields.CompletedDateTimeDateTimePicker.Value = .GetSingleValue(Of Date?)(Silos.ContactLog.Fields.COMPLETEDDATETIME)
                        _cfg.Fields.CompletedByUIDComboBox.SelectedValue = .GetSingleValue(Of Integer?)(Silos.ContactLog.Fields.COMPLETEDBYUID)
                    End With
                End If
                ' The remembered texts start from the loaded values, so only a user's change of a
                ' date runs its defaults.
                .ActionDateDatePicker.ResetPrevText()
                .CompletedDateTimeDateTimePicker.ResetPrevText()

                Finally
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
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                ' All messages are shown in one box, one per line. Saving continues only when the
                ' list is empty.
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim procResult As ProcResult = APSV.DataLayer.ContactLog_Supplier.Save(.ActionByUIDComboBox.SelectedValue, .ActionDateDatePicker.Value, .ActionPriorityIDComboBox.SelectedValue,
                                                                                       .CompletedByUIDComboBox.SelectedValue, .CompletedDateTimeDateTimePicker.Value, .ContactIDComboBox.SelectedValue,
                                                                                       .ContactLogID, .NotesTextBox.Value, .SubjectTextBox.Value, .SupplierID)
                If procResult.Success Then
                    ' The returned value becomes ContactLogID, so later refreshes and deletes use
                    ' the saved row.
                    .ContactLogID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged. Validation failures are just shown
                    ' to the user.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function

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
