Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace RemoteServer.Editor

    ''' <summary>
    ''' Moves one remote server between the database and the controls. IsDirty is cleared after
    ''' every load and after a successful save.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Configuration.Refresh reads this flag. It is set False here, after each completed
        ''' RefreshControls and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#Region "Refresh Methods"
        ''' <summary>
        ''' With an ID, the row is fetched and must succeed and contain exactly one row; otherwise a
        ''' ScreenDataException is thrown, and the second form passes True when the row count is
        ''' wrong. Without an ID, the cache item is cleared and the screen is in new-server mode.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .RemoteServerID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.RemoteServer.Get(.RemoteServerID)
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
                ' Events are suppressed so that filling the controls does not look like user edits
                ' to the handlers.
                WFSV.IsSuppressEvents = True
                Try

                ' Cleared, and the ID taken from the spawn parameters, only on the first load.
                If Not _cfg.IsInitialised Then
                    ' The ID is cleared first and then replaced by the spawn value, so a Nothing
                    ' in the spawn parameters means a new server.
                    .RemoteServerID = Nothing
                    .ServerTypeIDComboBox.SelectedValue = Nothing
                    .AdminNameTextBox.Value = Nothing
                    .ServerNameTextBox.Value = Nothing
                    .PortTextBox.Value = Nothing
                    .IsSecureCheckBox.IsChecked = False
                    .UserNameTextBox.Value = Nothing
                    .LoginPasswordTextBox.Value = Nothing
                    .RootFolderTextBox.Value = Nothing
                    .UNCFolderTextBox.Value = Nothing
                    .DisplayNameTextBox.Value = Nothing
                    .EmailSignatureTextBox.Value = Nothing

                    .RemoteServerID = _cfg.SpawnParameters.RemoteServerID
                End If

                '-- Server Type (Combo)
                Dim serverTypes As CacheItem = APSV.DataLayer.RemoteServerType.Get()
                If Not serverTypes.Success Then Throw New ScreenDataException(serverTypes)
                .ServerTypeIDComboBox.Initialize(serverTypes.Data, Silos.RemoteServerType.Fields.REMOTESERVERTYPEID, Silos.RemoteServerType.Fields.REMOTESERVERTYPENAME)

                LoadScreenData()

                ' On abort the method returns early. The Finally block still runs, but IsDirty is
                ' left unchanged because the reset below is skipped.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Values are copied only for an existing server. A new server keeps the cleared
                ' values from the first load.
                If .RemoteServerID.HasValue Then
                    .ServerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RemoteServer.Fields.REMOTESERVERTYPEID, True)
                    .AdminNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.ADMINNAME, True)
                    .ServerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.SERVERNAME, True)
                    .PortTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RemoteServer.Fields.PORT, True)
                    .IsSecureCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RemoteServer.Fields.ISSECURE, True)
                    .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.USERNAME, True)
                    .LoginPasswordTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.LOGINPASSWORD, True)
                    .RootFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.ROOTFOLDER, True)
                    .UNCFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.UNCFOLDER, True)
                    .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.DISPLAYNAME, True)
                    .EmailSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.EMAILSIGNATURE, True)
                End If

                Finally
                    ' Ensures suppression ends even when a ScreenDataException escapes to
                    ' Configuration.Refresh.
                    WFSV.IsSuppressEvents = False
                End Try
                ' Reached only after a full load. If an exception is thrown, IsDirty keeps its
                ' previous value.
                Me.IsDirty = False
            End With
        End Sub
#End Region

#Region "Save"
        ''' <summary>
        ''' A required text made of spaces alone passes Main_IsValid (it is not empty) and is
        ''' refused here, all messages in one box, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                If String.IsNullOrWhiteSpace(.AdminNameTextBox.Value) Then errorMessages.Add("Please enter the Admin Name.")
                If String.IsNullOrWhiteSpace(.ServerNameTextBox.Value) Then errorMessages.Add("Please enter the Server Name.")
                If String.IsNullOrWhiteSpace(.UserNameTextBox.Value) Then errorMessages.Add("Please enter the User Name.")
                ' For example, a blank Admin Name and a blank User Name produce one box with two
                ' lines.
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' RemoteServerID is passed as Nothing for a new server. The text boxes' values go
                ' straight to the data layer without further checks here.
                Dim procResult As ProcResult = APSV.DataLayer.RemoteServer.Save(.AdminNameTextBox.Value, .DisplayNameTextBox.Value, .EmailSignatureTextBox.Value, .IsSecureCheckBox.IsChecked, .LoginPasswordTextBox.Value, .PortTextBox.Value, .RemoteServerID, .ServerTypeIDComboBox.SelectedValue, .RootFolderTextBox.Value, .ServerNameTextBox.Value, .UNCFolderTextBox.Value, .UserNameTextBox.Value)
                If procResult.Success Then
                    ' The returned ID makes a new server an existing one for later saves.
                    .RemoteServerID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged. The user sees the
                    ' error message either way.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied after success and after failure alike, so the configuration always holds
                ' the latest save's row-version result.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function
#End Region

    End Class

End Namespace
