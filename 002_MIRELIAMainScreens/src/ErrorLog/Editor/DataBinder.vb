Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace ErrorLog.Editor

    ''' <summary>
    ''' Loads one error log entry into the read-only controls.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Refresh rebinds the controls while this is True. It is cleared at the end of each
        ''' successful RefreshControls.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        ''' <summary>
        ''' Exceptions thrown here are not caught in this class; they reach the Try in the
        ''' Configuration method that called RefreshControls. A failed fetch throws, and so does a
        ''' result that is not exactly one row. With no id, the cache is emptied.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .ErrorLogID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.ErrorLog.Get(.ErrorLogID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                Try

                ' Only a first load clears every control and takes the id from the spawn
                ' parameters. Later refreshes reload the same id into the existing controls.
                If Not _cfg.IsInitialised Then
                    .ErrorLogID = Nothing
                    .ErrorDateTimeTextBox.Value = Nothing
                    .ErrorTypeNameTextBox.Value = Nothing
                    .EventNameTextBox.Value = Nothing
                    .LoginNameTextBox.Value = Nothing
                    .MachineNameTextBox.Value = Nothing
                    .ErrorNumberTextBox.Value = Nothing
                    .UserErrorMessageTextBox.Value = Nothing
                    .ErrorMessageTextBox.Value = Nothing
                    .DetailsTextBox.Value = Nothing
                    .ParameterTextTextBox.Value = Nothing
                    .ExceptionTextTextBox.Value = Nothing

                    .ErrorLogID = _cfg.SpawnParameters.ErrorLogID
                End If

                LoadScreenData()

                ' On abort, the controls stay as they were and IsDirty is not reset.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' With no id, the controls keep the empty values set above.
                If .ErrorLogID.HasValue Then
                    ' The date is shown as day/month/year with 24-hour time and seconds. A null
                    ' date leaves the text box empty through the ?. operator.
                    .ErrorDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ErrorLog.Fields.ERRORDATETIME, True)?.ToString("dd/MM/yyyy HH:mm:ss")
                    .ErrorTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.ERRORTYPENAME, True)
                    .EventNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.EVENTNAME, True)
                    .LoginNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.LOGINNAME, True)
                    .MachineNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.MACHINENAME, True)
                    ' A null error number stays Nothing instead of becoming the text "0".
                    .ErrorNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ErrorLog.Fields.ERRORNUMBER, True)?.ToString()
                    .UserErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.USERERRORMESSAGE, True)
                    .ErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.ERRORMESSAGE, True)
                    .DetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.DETAILS, True)
                    .ParameterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.PARAMETERTEXT, True)
                    .ExceptionTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ErrorLog.Fields.EXCEPTIONTEXT, True)
                End If

                Finally
                    ' Events are re-enabled even when LoadScreenData throws, so the main form is
                    ' never left with events suppressed.
                    WFSV.IsSuppressEvents = False
                End Try
                ' This is reached only when no exception escapes and the abort exit above is not
                ' taken.
                Me.IsDirty = False
            End With
        End Sub

    End Class

End Namespace
