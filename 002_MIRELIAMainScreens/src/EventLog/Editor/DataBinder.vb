Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace EventLog.Editor

    ''' <summary>
    ''' Loads one event into the controls and saves its notes. IsDirty is cleared after every load and after a successful save.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' This is the screen's only dirty flag. A Notes edit sets it, and it decides whether Save
        ''' is enabled and whether Configuration.Refresh reloads.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        ''' <summary>
        ''' With an EventLogID the event is fetched into SCREENDATA.CacheItem. Without one the cache
        ''' is cleared and nothing is fetched.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .EventLogID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.EventLog.Get(.EventLogID)
                    ' A failed fetch, or a result that is not a single row, throws
                    ' ScreenDataException. That exception leaves RefreshControls through its
                    ' Finally and reaches the Catch of Configuration.Refresh.
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' On first load every field is cleared and EventLogID comes from SpawnParameters. Later
        ''' loads keep the current ID and re-read the same event.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while values are written, and the Finally restores them
                ' even when LoadScreenData throws.
                WFSV.IsSuppressEvents = True
                Try

                If Not _cfg.IsInitialised Then
                    .EventLogID = Nothing
                    .JobNameTextBox.Value = Nothing
                    .EventStatusNameTextBox.Value = Nothing
                    .EventTypeNameTextBox.Value = Nothing
                    .StartDateTimeTextBox.Value = Nothing
                    .EndDateTimeTextBox.Value = Nothing
                    .ScheduleNameTextBox.Value = Nothing
                    .SchedulerNameTextBox.Value = Nothing
                    .RequestedByNameTextBox.Value = Nothing
                    .ParameterTextTextBox.Value = Nothing
                    .JobErrorMessageTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing

                    .EventLogID = _cfg.SpawnParameters.EventLogID
                End If

                LoadScreenData()

                ' On abort this exits inside the Try, so the Finally still runs but IsDirty keeps
                ' its old value.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Without an ID the fields keep whatever they held, which on first load means the
                ' cleared values.
                If .EventLogID.HasValue Then
                    .JobNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.JOBNAME, True)
                    .EventStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.EVENTSTATUSNAME, True)
                    .EventTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.EVENTTYPENAME, True)
                    ' Dates show day before month with a 24-hour clock, so 2:07:09 pm reads
                    ' 14:07:09. A null date becomes Nothing through ?. instead of throwing.
                    .StartDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.EventLog.Fields.STARTDATETIME, True)?.ToString("dd/MM/yyyy HH:mm:ss")
                    .EndDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.EventLog.Fields.ENDDATETIME, True)?.ToString("dd/MM/yyyy HH:mm:ss")
                    .ScheduleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.SCHEDULENAME, True)
                    .SchedulerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.SCHEDULERNAME, True)
                    .RequestedByNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.REQUESTEDBYNAME, True)
                    .ParameterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.PARAMETERTEXT, True)
                    .JobErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.JOBERRORMESSAGE, True)
                    .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.NOTES, True)
                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' This line is reached only after a completed load, so just-loaded values never
                ' count as edits.
                Me.IsDirty = False
            End With
        End Sub

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                ' Messages are collected and shown together in one box, one per line. The only
                ' rule is that an EventLogID exists, and True means none were collected.
                Dim errorMessages As New List(Of String)
                If Not .EventLogID.HasValue Then errorMessages.Add("This event has not been saved, so it takes no notes.")
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' Only the notes are sent with the ID, because every other field is read-only and
                ' never saved.
                Dim procResult As ProcResult = APSV.DataLayer.EventLog_Notes.Save(.EventLogID, .NotesTextBox.Value)
                If procResult.Success Then
                    Me.IsDirty = False
                Else
                    ' Validation failures are only shown to the user, while other failures are
                    ' also logged.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' This is copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function

    End Class

End Namespace
