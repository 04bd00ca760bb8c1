' Event handlers for a job details screen, kept as part of the BusinessLogic class and sharing its
' _cfg screen state. Edits on the Machine Info and Service tabs set the data binder's dirty flag
' and then rerun that tab's permission refresh. The job date handler instead recalculates the
' warranty flag through a custom method, but only when the date text has changed. Every handler
' uses the same error path: screen data errors and unexpected exceptions both put _cfg into an
' abort state, and the Finally block then passes the screen to MainForm.ScreenCriticalError.
Option Compare Binary
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Constants
Imports LastResort = CloudStreet.WinForms.LastResort
Imports Constants = CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports MIRELIA.Common
Imports MIRELIA.Common.Structures
Imports Telerik.WinControls.UI

Imports Telerik.WinControls.UI.Docking

Namespace Job.Details
Partial Public Class BusinessLogic


#Region " Machine Info Tab "

    ''' <summary>
    ''' The dirty flag is set before Machine_RefreshControlPermissions runs, so the refresh runs
    ''' with the binder already flagged as holding unsaved edits.
    ''' </summary>
    Public Sub MainASoftwareTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException already carries its own error details, so it goes to
            ' SetAbortAndClose as is.
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            ' Any other exception is recorded under the generic ScreenUnhandledException error
            ' type, with the original exception attached.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            ' This check sits in Finally, so it runs whether or not an exception occurred. The
            ' screen goes to MainForm.ScreenCriticalError only when _cfg reports the abort state.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the handler above, for a different Machine Info field: mark the binder
    ''' dirty, then refresh permissions on the Machine Info tab.
    ''' </summary>
    Public Sub MainBSoftwareTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Each Machine Info field has its own handler, so adding a field means wiring up another copy
    ''' of this pattern.
    ''' </summary>
    Public Sub NCControlUnitTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub NCModelTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub NCSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' This is the last Machine Info field handler, and it also refreshes only the Machine Info tab
    ''' permissions.
    ''' </summary>
    Public Sub OEMNoTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Machine_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Service Tab "

    ''' <summary>
    ''' Service tab handlers follow the Machine Info pattern but call
    ''' Service_RefreshControlPermissions, so an edit here re-evaluates only Service tab controls.
    ''' </summary>
    Public Sub CustomerRemarksTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngineerRemarksTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A checkbox toggle counts as an edit just like typed text, so flipping it marks the screen
    ''' dirty.
    ''' </summary>
    Public Sub IsMachineFullyOperationalCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub IsSafetyFunctionsOperationalCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' ValueChanged fires on every change of the date value, so each new date picked marks the
    ''' screen dirty and refreshes permissions.
    ''' </summary>
    Public Sub ReportIssueDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A change of the selected contact counts as an edit and marks the screen dirty.
    ''' </summary>
    Public Sub AcceptanceCustomerContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Service_RefreshControlPermissions()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Job Header Tab "

    ''' <summary>
    ''' This handler runs on Validated rather than on every keystroke, so the warranty recalculation
    ''' happens once, after the user leaves the date field.
    ''' </summary>
    Public Sub JobDateDatePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' When the date text has not changed since the last reset, nothing is recalculated
                ' and the dirty flag is left untouched.
                If .JobDateDatePicker.HasTextChanged Then
                    'Update IsWarranty flag appropriately
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateIsWarranty(sender, e)
                    ' A screen data error is turned into an exception here. That skips the message
                    ' and the ResetPrevText call, and routes control to the abort path in the
                    ' Catch block.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult) 'Stop processing for screen data error
                    ' A message that is not a screen data error is only shown to the user, and
                    ' processing continues.
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    ' Resetting the stored previous text only after a successful recalculation
                    ' means the next Validated call skips the update unless the date is edited
                    ' again. After a failure the old text is kept.
                    .JobDateDatePicker.ResetPrevText()
                End If

            End With

        Catch ex As ScreenDataException
            ' The job date handler takes the same abort path as the field handlers, so a failed
            ' warranty update closes the screen through ScreenCriticalError.
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

End Class
End Namespace
