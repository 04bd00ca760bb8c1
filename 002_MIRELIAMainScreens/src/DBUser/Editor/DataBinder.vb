' Moves one user record between the data layer and the editor's controls. RefreshControls resets
' fields on first load and calls LoadScreenData to fetch the record into SCREENDATA.CacheItem. It
' then copies each column into its control and fills the region and role combo boxes from their
' own cached lists. Main_Save sends the control values back and stores the returned id, and Delete
' removes the record by DBUserID. Events are suppressed while controls are filled, and IsDirty is
' cleared after a refresh and a successful save.
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports MIRELIA.Common

Namespace DBUser.Editor
    Public Class DataBinder

#Region "Members"
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Configuration.Refresh reloads controls when this is True. It is cleared after
        ''' RefreshControls and a successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean = False
#End Region 'Members


#Region "Constructor"
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            IsDirty = False
        End Sub 'New
#End Region 'Constructor


#Region "Methods - Data Operations"
        ''' <summary>
        ''' A Nothing DBUserID means a new user, so no record is fetched and the cache is cleared.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .DBUserID IsNot Nothing Then
                    Dim cacheResult As CacheItem = APSV.DataLayer.DBUser.Get(.DBUserID)

                    ' The exception propagates out of RefreshControls to Configuration.Refresh,
                    ' which turns it into an abort-and-close.
                    If Not cacheResult.Success Then Throw New ScreenDataException(cacheResult)
                    ' Zero or several rows for one id are also treated as an error.
                    If Not cacheResult.IsSingleRow Then Throw New ScreenDataException(cacheResult, True)

                    SCREENDATA.CacheItem = cacheResult
                Else
                    SCREENDATA.CacheItem = Nothing
                End If 'Not .DBUserID Is Nothing
            End With 'Fields
        End Sub 'LoadScreenData
#End Region 'Methods - Data Operations


#Region "Methods - Bindings"
        Public Sub RefreshControls()
            With _cfg.Fields
                'Suppress DataBindings, Events and Validations.
                WFSV.IsSuppressEvents = True
                Try

                ' Only on the first load: fields are reset to blanks and DBUserID is taken from
                ' the spawn parameters. Later refreshes keep the current DBUserID, such as the id
                ' assigned by a save.
                If Not _cfg.IsInitialised Then
                    .DBUserID = Nothing
                    .HasTwoFactor = False
                    .IsSingleSignOn = False
                    .PrevDBUserID = Nothing
                    .PrevEmailAddress = Nothing
                    .DisplayNameTextBox.Value = Nothing
                    .EmailAddressTextBox.Value = Nothing
                    .IsActiveCheckBox.IsChecked = False
                    .IsEngineerCheckBox.IsChecked = False
                    .IsRelationshipContactCheckBox.IsChecked = False
                    .OfficePhoneTextBox.Value = Nothing
                    .RegionIDComboBox.SelectedValue = Nothing
                    .UserInitialsTextBox.Value = Nothing
                    .UserNameTextBox.Value = Nothing
                    .UserRoleIDComboBox.SelectedValue = Nothing
                    .IsWebUser = False

                    ' A Nothing id from the spawn parameters puts the screen in add mode.
                    .DBUserID = _cfg.SpawnParameters.DBUserID
                End If 'Not _cfg.IsInitialised


                'Get the CacheItem for the screen's data and throw an exception if it was not successful.
                LoadScreenData()

                ' Stops filling controls once an abort is pending.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If '_cfg.IsAbortAndClose

                ' Each field follows one pattern. An existing record reads its value from the
                ' cache. A new record on first load gets a default, such as IsActive = True. A new
                ' record on a later refresh keeps whatever is on screen.
                If .DBUserID IsNot Nothing Then .HasTwoFactor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.HASTWOFACTOR)
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .HasTwoFactor = False

                If .DBUserID IsNot Nothing Then .IsSingleSignOn = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISSINGLESIGNON)
                If .DBUserID IsNot Nothing Then .PrevDBUserID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.DBUSERID)
                If .DBUserID IsNot Nothing Then .PrevEmailAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
                If .DBUserID IsNot Nothing Then .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.DISPLAYNAME)
                If .DBUserID IsNot Nothing Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
                If .DBUserID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISACTIVE)
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
                If .DBUserID IsNot Nothing Then .IsEngineerCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISENGINEER)
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsEngineerCheckBox.IsChecked = False
                If .DBUserID IsNot Nothing Then .IsRelationshipContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISRELATIONSHIPCONTACT)
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsRelationshipContactCheckBox.IsChecked = False
                If .DBUserID IsNot Nothing Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.OFFICEPHONE)
                ' The argument is True when adding a new user. The combo is initialised with the
                ' list before its SelectedValue is set, so the saved id can match an item.
                SCREENDATA.RegionIDComboBox_CACHEITEM = APSV.DataLayer.Region.Get(.DBUserID Is Nothing)
                If Not SCREENDATA.RegionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RegionIDComboBox_CACHEITEM)
                .RegionIDComboBox.Initialize(SCREENDATA.RegionIDComboBox_CACHEITEM.Data, Silos.Region.Fields.REGIONID, Silos.Region.Fields.REGIONNAME)
                If .DBUserID IsNot Nothing Then .RegionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.REGIONID)
                If .DBUserID IsNot Nothing Then .UserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.USERINITIALS)
                If .DBUserID IsNot Nothing Then .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.USERNAME)
                ' Fills the role list.
                SCREENDATA.UserRoleIDComboBox_CACHEITEM = APSV.DataLayer.DBUserRole.Get(False, True)
                If Not SCREENDATA.UserRoleIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.UserRoleIDComboBox_CACHEITEM)
                .UserRoleIDComboBox.Initialize(SCREENDATA.UserRoleIDComboBox_CACHEITEM.Data, Silos.DBUserRole.Fields.USERROLEID, Silos.DBUserRole.Fields.USERROLENAME)
                If .DBUserID IsNot Nothing Then .UserRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.USERROLEID)
                If .DBUserID IsNot Nothing Then .IsWebUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISWEBUSER)
                ' For a new user with a chosen role, the web-user flag is looked up from that
                ' role's record. On first load the role was just reset to Nothing, so the flag
                ' stays False.
                If .DBUserID Is Nothing AndAlso .UserRoleIDComboBox.SelectedValue IsNot Nothing Then .IsWebUser = APSV.DataLayer.DBUserRole.Get(False, False, False, .UserRoleIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.DBUserRole.Fields.ISWEBUSER)

                'Resume DataBindings, Events and Validations.
                Finally
                    ' Runs even when a ScreenDataException is thrown, so events are never left
                    ' suppressed.
                    WFSV.IsSuppressEvents = False
                End Try

                ' Skipped on the abort exit and on exceptions, so IsDirty then keeps its earlier
                ' value.
                IsDirty = False
            End With 'Fields
        End Sub 'RefreshControls

        Public Sub SetControlInitialValues()
        End Sub 'SetControlInitialValues

        ''' <summary>
        ''' Nothing for a new user until a display name is typed.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.DisplayNameTextBox.Value
        End Function 'GetScreenSubTitle
#End Region 'Methods - Bindings


#Region "Methods - Main Save, Add, Edit, Delete"
        ''' <summary>
        ''' Collects validation messages and shows them together, one per line, in one box. Returns
        ''' True only when there are none.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errors As New List(Of String)

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))

                Return errors.Count = 0
            End With 'Fields
        End Function 'Main_PreSave


        ''' <summary>
        ''' A Nothing DBUserID saves a new user. The returned id then becomes DBUserID, so the next
        ''' RefreshControls loads the saved record as an existing one. HasTwoFactor is sent back as
        ''' it was loaded.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result As ProcResult = APSV.DataLayer.DBUser.Save(.DBUserID, .DisplayNameTextBox.Value, .EmailAddressTextBox.Value, .IsActiveCheckBox.IsChecked, .IsEngineerCheckBox.IsChecked, .IsRelationshipContactCheckBox.IsChecked, .OfficePhoneTextBox.Value, .RegionIDComboBox.SelectedValue, .UserInitialsTextBox.Value, .UserNameTextBox.Value, .UserRoleIDComboBox.SelectedValue, .HasTwoFactor)

                If result.Success Then
                    .DBUserID = result.ReturnValue

                    IsDirty = False
                Else
                    ' Only non-validation failures are logged. The user message is shown in both
                    ' cases.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If 'result.Success

                ' Copied whether the save succeeded or failed.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With 'Fields
        End Function 'Main_Save


        ''' <summary>
        ''' Deletes by the current DBUserID. A failure is logged and shown the same way as in
        ''' Main_Save.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim result As ProcResult = APSV.DataLayer.DBUser.Delete(_cfg.Fields.DBUserID)

            If result.Success Then
                Return True
            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)

                Return False
            End If 'result.Success
        End Function 'Delete
#End Region 'Methods - Main Save, Add, Edit, Delete
    End Class 'DataBinder
End Namespace 'MIRELIA.Main.Screens.DBUser.Editor
