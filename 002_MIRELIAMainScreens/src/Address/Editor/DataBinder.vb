Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace Address.Editor

    ''' <summary>
    ''' Moves one address row between the data layer, the SCREENDATA cache and the text boxes, and
    ''' tracks unsaved edits in IsDirty.
    ''' </summary>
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
        ''' <summary>
        ''' Fills SCREENDATA.CacheItem, which BusinessLogic also reads for the saved postcode and
        ''' its map URL.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' An existing address must load exactly one row; failure or a wrong row count
                ' throws ScreenDataException, which makes Refresh abort and close the screen.
                If .AddressID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.Address.Get(.AddressID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    ' A successful result that is not exactly one row is also treated as a screen
                    ' data failure.
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' A new address has no row, so the cache is cleared; RefreshState's Add check
                    ' depends on this to avoid reading it.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while values load. The Finally block below restores them
                ' even when LoadScreenData throws, and the exception then reaches
                ' Configuration.Refresh's catch.
                WFSV.IsSuppressEvents = True
                Try

                ' Fields are cleared and AddressID taken from the spawn parameters only on first
                ' load. Later refreshes keep the AddressID set by a save.
                If Not _cfg.IsInitialised Then
                    ' On first load AddressID is cleared before the text boxes, then taken from
                    ' SpawnParameters, where Nothing means a new address.
                    .AddressID = Nothing

                    .Address1TextBox.Value = Nothing
                    .Address2TextBox.Value = Nothing
                    .Address3TextBox.Value = Nothing
                    .TownTextBox.Value = Nothing
                    .CountyTextBox.Value = Nothing
                    .PostcodeTextBox.Value = Nothing
                    .CountryTextBox.Value = Nothing

                    .AddressID = _cfg.SpawnParameters.AddressID
                End If

                LoadScreenData()
                ' LoadScreenData throws rather than setting the flag, so this catches only an
                ' abort flagged earlier; it exits without loading any values.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each line is guarded by HasValue because the cache is Nothing for a new address,
                ' and the text boxes stay empty from the reset above.
                If .AddressID.HasValue Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1)
                If .AddressID.HasValue Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2)
                If .AddressID.HasValue Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3)
                If .AddressID.HasValue Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.TOWN)
                If .AddressID.HasValue Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.COUNTY)
                If .AddressID.HasValue Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE)
                If .AddressID.HasValue Then .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.COUNTRY)

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Values just loaded count as unchanged.
                Me.IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Has no body. ShowScreen calls it after the first Refresh, so controls hold only what
        ''' RefreshControls loaded.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub
#End Region

#Region "Save Methods"
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                ' The list starts empty and nothing adds to it, so no message is shown and the
                ' method returns True.
                Dim errorMessages As New List(Of String)
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' AddressID is Nothing for a new address and the loaded ID for an existing one.
                ' Values come from the text boxes, so unsaved edits are what gets written.
                Dim procResult As ProcResult = APSV.DataLayer.Address.Save(.Address1TextBox.Value, .Address2TextBox.Value, .Address3TextBox.Value, .AddressID, .CountryTextBox.Value, .CountyTextBox.Value, .PostcodeTextBox.Value, .TownTextBox.Value)
                If procResult.Success Then
                    ' The returned value becomes AddressID, which the caller reads back.
                    .AddressID = procResult.ReturnValue
                    ' Clearing the flag lets a following Refresh keep the controls as they are
                    ' instead of reloading them.
                    Me.IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; the user message
                    ' is shown in both cases.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                ' A False result makes MainSaveButton_Click stop before closing or refreshing.
                Return procResult.Success
            End With
        End Function
#End Region

    End Class

End Namespace
