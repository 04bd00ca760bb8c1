Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace Contact.Editor

    ''' <summary>
    ''' Moves one contact between the data layer and the Fields controls: RefreshControls loads the
    ''' row and fills the controls, Main_PreSave and Main_Save write them back, Delete removes the
    ''' row, and IsDirty is cleared after a completed load or a successful save.
    ''' </summary>
    Public Class DataBinder

        'Members
        Private ReadOnly _cfg As Configuration

        'Properties
        Public Property IsDirty As Boolean = False

        'Methods
        Public Sub New(configuration As Configuration)
            ' The configuration supplies the Fields, the spawn parameters and the flags
            ' (IsInitialised, IsAbortAndClose, HasRowVersionValidation) that the methods below
            ' read and set.
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#Region "Refresh Methods"
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' An existing contact must load exactly one row; failure or a wrong row count
                ' throws ScreenDataException, which makes Refresh abort and close the screen.
                If .ContactID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.Contact.Get(Nothing, .ContactID, False, Nothing)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    ' The row goes into the shared SCREENDATA module, so RefreshControls and
                    ' SCREENDATA.IsValid read the same item; a new contact clears it so no earlier
                    ' contact's row is reused.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Suppression is switched on for the whole fill and switched off in Finally, so an
                ' exception from LoadScreenData or from the title load still switches it off
                ' again.
                WFSV.IsSuppressEvents = True
                Try

                ' Fields are cleared and the IDs taken from the spawn parameters only on first load.
                ' Later refreshes keep the ContactID set by a save.
                If Not _cfg.IsInitialised Then
                    .ContactID = Nothing
                    .TitleIDComboBox.SelectedValue = Nothing
                    .FirstNameTextBox.Value = Nothing
                    .LastNameTextBox.Value = Nothing
                    .PositionTextBox.Value = Nothing
                    .DepartmentTextBox.Value = Nothing
                    .OfficePhoneTextBox.Value = Nothing
                    .MobilePhoneTextBox.Value = Nothing
                    .HomePhoneTextBox.Value = Nothing
                    .FaxNoTextBox.Value = Nothing
                    .EmailAddressTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .IsActiveCheckBox.IsChecked = False
                    .IsInstallationContactCheckBox.IsChecked = False
                    .IsInvoiceContactCheckBox.IsChecked = False
                    .IsKeyContactCheckBox.IsChecked = False
                    .IsSalesContactCheckBox.IsChecked = False
                    .IsTechnicalContactCheckBox.IsChecked = False

                    .ContactID = _cfg.SpawnParameters.ContactID
                    .ClientID = _cfg.SpawnParameters.ClientID
                    .SupplierID = _cfg.SpawnParameters.SupplierID
                End If

                ' On IsAbortAndClose the sub returns before any control is filled, and IsDirty
                ' keeps its earlier value because the reset at the end is skipped.
                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' An existing contact belongs to the client or supplier of its row.
                If .ContactID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.CLIENTID)
                If .ContactID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.SUPPLIERID)

                ' A new contact is offered the active titles only.
                SCREENDATA.TitleIDComboBox_CACHEITEM = APSV.DataLayer.Title.Get(Not .ContactID.HasValue)
                If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM)
                ' The list is bound with TITLEID as value and TITLENAME as display before the
                ' selection is set, so the stored TITLEID has items to match.
                .TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, Silos.Title.Fields.TITLEID, Silos.Title.Fields.TITLENAME)
                If .ContactID.HasValue Then .TitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.TITLEID)

                ' Each value is copied only when ContactID has a value; for a new contact the
                ' first load leaves the cleared values, and a later refresh of a still-unsaved
                ' contact keeps what the user typed.
                If .ContactID.HasValue Then .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.FIRSTNAME)
                If .ContactID.HasValue Then .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.LASTNAME)
                If .ContactID.HasValue Then .PositionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.POSITION)
                If .ContactID.HasValue Then .DepartmentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.DEPARTMENT)
                If .ContactID.HasValue Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.OFFICEPHONE)
                If .ContactID.HasValue Then .MobilePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.MOBILEPHONE)
                If .ContactID.HasValue Then .HomePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.HOMEPHONE)
                If .ContactID.HasValue Then .FaxNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.FAXNO)
                If .ContactID.HasValue Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.EMAILADDRESS)
                If .ContactID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.NOTES)
                If .ContactID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISACTIVE)
                If .ContactID.HasValue Then .IsInstallationContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISINSTALLATIONCONTACT)
                If .ContactID.HasValue Then .IsInvoiceContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISINVOICECONTACT)
                If .ContactID.HasValue Then .IsKeyContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISKEYCONTACT)
                If .ContactID.HasValue Then .IsSalesContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISSALESCONTACT)
                If .ContactID.HasValue Then .IsTechnicalContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISTECHNICALCONTACT)
                ' A new contact defaults to active.
                If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Values just loaded count as unchanged.
                Me.IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Has no body, so calling it changes no control; all values are set in RefreshControls.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub
#End Region

#Region "Save Methods"
        ''' <summary>
        ''' Any message added to errorMessages blocks the save and is shown in one box, one message
        ''' per line; with the list as built here the result is True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' GetValueOrDefault turns a check box whose IsChecked is Nothing into False; on success
        ''' ContactID takes the returned key, so a new contact saved as, for example, 57 keeps
        ''' ContactID 57 and the next RefreshControls loads row 57 instead of clearing the controls.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim procResult As ProcResult = APSV.DataLayer.Contact.Save(.ClientID, .ContactID, .DepartmentTextBox.Value, .EmailAddressTextBox.Value, .FaxNoTextBox.Value, .FirstNameTextBox.Value, .HomePhoneTextBox.Value, .IsActiveCheckBox.IsChecked.GetValueOrDefault, .IsInstallationContactCheckBox.IsChecked.GetValueOrDefault, .IsInvoiceContactCheckBox.IsChecked.GetValueOrDefault, .IsKeyContactCheckBox.IsChecked.GetValueOrDefault, .IsSalesContactCheckBox.IsChecked.GetValueOrDefault, .IsTechnicalContactCheckBox.IsChecked.GetValueOrDefault, .LastNameTextBox.Value, .MobilePhoneTextBox.Value, .NotesTextBox.Value, .OfficePhoneTextBox.Value, .PositionTextBox.Value, .SupplierID, .TitleIDComboBox.SelectedValue)
                If procResult.Success Then
                    .ContactID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only failures flagged as not being validation errors are logged, while every
                    ' failure shows the user message.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied whether the save worked or failed, so the configuration always reflects
                ' the most recent attempt.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function

        ''' <summary>
        ''' Deletes by the current ContactID and returns True with no message on success, leaving
        ''' the controls unchanged; a failure is logged and shown in the same way as in Main_Save.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim procResult = APSV.DataLayer.Contact.Delete(_cfg.Fields.ContactID)
            If procResult.Success Then Return True

            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            Return False
        End Function
#End Region

    End Class

End Namespace
