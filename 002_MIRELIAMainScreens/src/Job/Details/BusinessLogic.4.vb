' Responds to value changes on the Job Details screen. Choosing an engineer in the filter combo
' loads that job-engineer record into the acceptance and remarks controls. Changing the client
' reloads the acceptance contact list. The other handlers mark the data binder dirty and refresh
' control permissions for the Main or Machine group. All handlers share Me._cfg, the global
' WFSV.IsSuppressEvents flag and one error path: a ScreenDataException or any other exception sets
' abort-and-close, and the Finally block then calls MainForm.ScreenCriticalError whenever the
' abort flag is set.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports MIRELIA.Common
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Constants.Constants_SD
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Enums
Imports MIRELIA.Common.Exports
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports CommonData = MIRELIA.Common.Structures.CommonData
Imports Fields = MIRELIA.Main.Screens.Job.Details.Fields
Imports MainAction = MIRELIA.Main.Screens.Job.Details.CustomMethods.MainAction


Namespace Job.Details

   Partial Public Class BusinessLogic


#Region " Key Events "

      ''' <summary>
      ''' Copies fields of the JobEngineer record chosen in the filter combo into the screen, or
      ''' clears them all when nothing is selected. The work is bracketed by
      ''' TabFilterEventTally.Increment and Decrement. If an exception is thrown, the Decrement and
      ''' RefreshState calls are skipped. Only the suppress flag is restored, in Finally.
      ''' </summary>
      Public Sub Service_JobEngineerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try
            With Me._cfg.Fields

               Me._cfg.TabFilterEventTally.Increment()
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

               ' Every block repeats the HasValue test and calls APSV.DataLayer.JobEngineer.Get
               ' again with the same selected value. That makes nine lookups for one selection,
               ' and the Success of each result is not checked here. When the combo has no
               ' selection, EngineerUID becomes Nothing.
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  .EngineerUID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.JobEngineer.Fields.ENGINEERUID)
               Else : .EngineerUID = Nothing

               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               ' Between blocks the suppress flag is set to False and straight back to True, so
               ' each assignment below is made with IsSuppressEvents True.
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then

                  ' JobEngineerID is read from the record's JOBENGINEERID column, not taken from
                  ' the combo's selected value directly.
                  .JobEngineerID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.JobEngineer.Fields.JOBENGINEERID)
               Else
                  .JobEngineerID = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  ' The acceptance engineer text box shows the engineer's display name from the
                  ' record, and it is cleared to Nothing without a selection.
                  .AcceptanceEngineerTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of String)(DAL.Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME)
               Else
                  .AcceptanceEngineerTextBox.Value = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  ' Customer remarks and engineer remarks come from two separate string columns of
                  ' the same record.
                  .CustomerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of String)(DAL.Silos.JobEngineer.Fields.CUSTOMERREMARKS)
               Else
                  .CustomerRemarksTextBox.Value = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  .EngineerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of String)(DAL.Silos.JobEngineer.Fields.ENGINEERREMARKS)
               Else
                  .EngineerRemarksTextBox.Value = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  ' The two operational flags are read as non-nullable Boolean and reset to False,
                  ' not Nothing, when no engineer is selected.
                  .IsMachineFullyOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.JobEngineer.Fields.ISMACHINEFULLYOPERATIONAL)
               Else
                  .IsMachineFullyOperationalCheckBox.IsChecked = False
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  .IsSafetyFunctionsOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.JobEngineer.Fields.ISSAFETYFUNCTIONSOPERATIONAL)
               Else
                  .IsSafetyFunctionsOperationalCheckBox.IsChecked = False
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  ' The report issue date is read as a nullable Date, so a record without a date
                  ' also leaves the picker at Nothing.
                  .ReportIssueDateDatePicker.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Date?)(DAL.Silos.JobEngineer.Fields.REPORTISSUEDATE)
               Else
                  .ReportIssueDateDatePicker.Value = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
               If .Service_JobEngineerIDFilterComboBox.SelectedValue.HasValue Then
                  ' This sets only the selected contact. The combo's list comes from the latest
                  ' ClientID_TextChanged load, so the stored contact ID must be in that list to
                  ' show.
                  .AcceptanceCustomerContactIDComboBox.SelectedValue = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.JobEngineer.Fields.ACCEPTANCECUSTOMERCONTACTID)
               Else
                  .AcceptanceCustomerContactIDComboBox.SelectedValue = Nothing
               End If

               CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

               Me._cfg.TabFilterEventTally.Decrement()
               ' RefreshState runs once, after every field has been assigned and the tally
               ' decremented.
               RefreshState()
            End With

         Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes on its own error type, parameter text and user message.
            ' Any other exception is recorded as ScreenUnhandledException with the exception attached.
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            ' Any other exception is recorded as ScreenUnhandledException with the exception
            ' attached.
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            ' Resetting the flag here means an exception part-way through the sequence does not
            ' leave IsSuppressEvents set to True.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Reloads the acceptance contact list whenever the client changes, and sets the combo's
      ''' dependency permission to match.
      ''' </summary>
      Public Sub ClientID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               ' The previous selection is cleared first, with events not suppressed, so a contact
               ' of the old client never stays selected after the list is reloaded or the combo
               ' turns ReadOnly.
               .AcceptanceCustomerContactIDComboBox.SelectedValue = Nothing

               If .ClientID.HasValue Then
                  ' The contact combo only gets Enabled permission while a client is set. Without a
                  ' client it gets ReadOnly and its list is not reloaded.
                  .AcceptanceCustomerContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                  ' The list is fetched for the current ClientID. The second argument is True only
                  ' while the job has no JobID. The result is kept in SCREENDATA so its Success
                  ' flag and Data can be read below.
                  SCREENDATA. _
                   AcceptanceCustomerContactIDComboBox_CACHEITEM = _
                   APSV.DataLayer.Contact_SimpleList. _
                   Get(.ClientID, Not .JobID.HasValue)

                  ' A failed load becomes a ScreenDataException built from the cache item, which
                  ' the catch below turns into abort-and-close.
                  If Not SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM, False)

                  ' The combo is initialised with CONTACTID as value and CONTACTSHORTNAME as
                  ' display text, while events are suppressed.
                  CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                  .AcceptanceCustomerContactIDComboBox. _
                   Initialize( _
                   SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM.Data, _
                   DAL.Silos.Contact_SimpleList.Fields.CONTACTID, _
                   DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)

                  CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
               Else
                  .AcceptanceCustomerContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
               End If

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Each plain field-change handler follows the same pattern: it marks the binder dirty and
      ''' re-evaluates Main permissions for an Entry interaction. The edited value is not inspected.
      ''' </summary>
      Public Sub ClientOrderNumberTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               ' Setting IsDirty before the permission refresh lets that refresh see the screen as
               ' changed.
               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Any toggle of the repair check box, on or off, marks the job dirty the same way.
      ''' </summary>
      Public Sub IsRepairCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields


               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Unlike the other check boxes, this one also calls RefreshState and then hands the event to
      ''' CustomMethods. The dirty flag and permissions are already updated before the custom method
      ''' runs.
      ''' </summary>
      Public Sub IsSoftwareUpgradeCheckBox_ToggleStateChanged(ByVal sender As System.Object,
                                                              ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)

               RefreshState()

               ' The custom method's result is stored on _cfg.CustomMethodResult, where the next
               ' two checks read it.
               Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.IsSoftwareUpgradeCheckBox_ToggleStateChanged(sender, e)
               ' A result that reports a screen data error is rethrown as ScreenDataException, so
               ' it takes the same abort-and-close path as a failed data load.
               If Me._cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(Me._cfg.CustomMethodResult)
               ' Otherwise any user message is shown in an OK message box, and the screen stays
               ' open.
               If Me._cfg.CustomMethodResult.HasMessage Then
                  CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
               End If

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Warranty toggles only mark the data dirty and refresh Main permissions. No custom method
      ''' is called.
      ''' </summary>
      Public Sub IsWarrantyCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' A date change is treated like a text edit: the picker's new value is not validated here.
      ''' </summary>
      Public Sub JobDateDatePicker_ValueChanged(ByVal sender As System.Object,
                                                ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)


            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Every edit of the notes text fires this handler, so the permission refresh runs once per
      ''' change event.
      ''' </summary>
      Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' The COA number belongs to the Machine group, so this refreshes Machine permissions rather
      ''' than Main ones.
      ''' </summary>
      Public Sub COANoTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Machine_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

      ''' <summary>
      ''' Ladder edits also go through Machine_RefreshControlPermissions, matching the COA number
      ''' handler above.
      ''' </summary>
      Public Sub LadderTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

         Try

            With Me._cfg.Fields

               Me._cfg.DataBinder.IsDirty = True
               Machine_RefreshControlPermissions(UserInteractionType.Entry)

            End With

         Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            Me._cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
         Finally
            If Me._cfg.IsAbortAndClose Then
               MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(Me._cfg)
            End If

         End Try

      End Sub

#End Region

   End Class

End Namespace
