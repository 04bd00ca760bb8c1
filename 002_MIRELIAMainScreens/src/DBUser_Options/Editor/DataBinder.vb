Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUser_Options.Editor
    ''' <summary>
    ''' Shows and saves the current user's own options; a saved option takes effect at once.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while the check box is loaded, so setting IsChecked does
                ' not fire the ToggleStateChanged handler wired by Controller. The Finally block
                ' turns them back on even when a ScreenDataException is thrown.
                WFSV.IsSuppressEvents = True
                Try

                ' Loads the current user's row and keeps it as the cache that SCREENDATA.IsValid
                ' later checks to decide whether Configuration.Refresh must reload.
                SCREENDATA.CacheItem = APSV.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID)
                ' A failed read or a result that is not exactly one row throws.
                ' Configuration.Refresh turns this into abort and close.
                If Not SCREENDATA.CacheItem.Success Then Throw New ScreenDataException(SCREENDATA.CacheItem)
                If Not SCREENDATA.CacheItem.IsSingleRow Then Throw New ScreenDataException(SCREENDATA.CacheItem, True)

                .IsAutoCollapseFilterPanelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(MIRELIA.Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Reached only after a successful load. A throw above leaves IsDirty unchanged.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function GetScreenSubTitle() As String
            Return WFSV.CurrentUser.DisplayName
        End Function

        Public Function Main_PreSave() As Boolean
            Return True
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' Saves the check box value for the current user only.
                Dim result As ProcResult = APSV.DataLayer.DBUser_Options.Save(WFSV.CurrentUser.UserID, .IsAutoCollapseFilterPanelCheckBox.IsChecked.Value)

                If result.Success Then
                    ' On success the in-memory setting is updated as well, so the option applies
                    ' at once without reloading the user.
                    WFSV.IsAutoCollapseFilterPanel = .IsAutoCollapseFilterPanelCheckBox.IsChecked.Value
                    IsDirty = False
                Else
                    ' Validation failures only show their message to the user. Any other failure
                    ' is also logged.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                Return result.Success
            End With
        End Function

    End Class
End Namespace
