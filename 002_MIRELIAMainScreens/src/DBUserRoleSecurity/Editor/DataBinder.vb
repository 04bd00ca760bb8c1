Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUserRoleSecurity.Editor
    ''' <summary>
    ''' Moves data between the role permission record and the screen controls, and saves its
    ''' permission type.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' RefreshControls reads the record for Fields.UserRoleSecurityID into
        ''' SCREENDATA.CacheItem. It fills the two read-only text boxes, loads the permission type
        ''' list and selects the stored type. Main_Save sends that ID with the combo's selected
        ''' value to the data layer. Both methods clear IsDirty when they succeed.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Loading runs with WFSV.IsSuppressEvents set, and Finally clears it even when a
                ' ScreenDataException escapes, so a failed load never leaves events suppressed.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first refresh takes the ID from the spawn parameters; later refreshes
                ' reuse the ID already held in Fields.
                If Not _cfg.IsInitialised Then .UserRoleSecurityID = _cfg.SpawnParameters.UserRoleSecurityID

                SCREENDATA.CacheItem = APSV.DataLayer.DBUserRoleSecurity.Get(.UserRoleSecurityID)
                If Not SCREENDATA.CacheItem.Success Then Throw New ScreenDataException(SCREENDATA.CacheItem)
                ' A read that succeeds but does not return exactly one row is also rejected, with
                ' the second argument True.
                If Not SCREENDATA.CacheItem.IsSingleRow Then Throw New ScreenDataException(SCREENDATA.CacheItem, True)

                .UserRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity.Fields.USERROLENAME)
                .SecurityGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPNAME)

                SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = APSV.DataLayer.PermissionType.Get()
                If Not SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM)
                .PermissionTypeIDComboBox.Initialize(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPEID, MIRELIA.Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPENAME)
                ' This runs after Initialize, so the value is looked up in the list just loaded; a
                ' Nothing permission type stays Nothing through Integer?.
                .PermissionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity.Fields.PERMISSIONTYPEID)

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' This line runs only when loading did not throw, so a failed load leaves IsDirty
                ' as it was.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function GetScreenSubTitle() As String
            Return $"{_cfg.Fields.UserRoleNameTextBox.Value} - {_cfg.Fields.SecurityGroupNameTextBox.Value}"
        End Function

        Public Function Main_PreSave() As Boolean
            Return True
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result As ProcResult = APSV.DataLayer.DBUserRoleSecurity.Save(.UserRoleSecurityID, .PermissionTypeIDComboBox.SelectedValue)

                If result.Success Then
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but every failure shows
                    ' UserErrorMessage.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' This is recorded for success and failure alike.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class
End Namespace
