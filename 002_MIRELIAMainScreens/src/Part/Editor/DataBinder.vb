' Moves part data between the data layer and the editor's fields. On the first refresh
' RefreshControls clears every field and takes PartID from the spawn parameters. LoadScreenData
' then puts the part row into the shared SCREENDATA cache, and controls are filled from it, or,
' for a new part, from defaults and the spawning order type. Main_Save writes the fields back and
' keeps the returned ID, so a new part becomes an existing one. Main_Save and Delete both show
' failures to the user and return False.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace Part.Editor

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
        ''' Throws ScreenDataException when the fetch fails or does not return exactly one row;
        ''' Configuration.Refresh catches it and aborts the screen.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .PartID.HasValue Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.Part.Get(.PartID)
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
                ' Events stay suppressed while controls are filled from data. Every exit, thrown or
                ' not, turns them back on.
                WFSV.IsSuppressEvents = True
                Try

                ' Runs only before the first show; later refreshes keep the current PartID,
                ' including one set by Main_Save.
                If Not _cfg.IsInitialised Then ' Initialisation
                    .OrderTypeID = Nothing
                    .PartID = Nothing

                    .IsActiveCheckBox.IsChecked = False
                    .PartCodeTextBox.Value = Nothing
                    .PartDetailsTextBox.Value = Nothing
                    .PartNameTextBox.Value = Nothing
                    .PartRemarksTextBox.Value = Nothing
                    .OrderTypeNameTextBox.Value = Nothing

                    ' A null PartID here means the editor creates a new part.
                    .PartID = _cfg.SpawnParameters.PartID
                End If

                LoadScreenData()
                ' Leaves without clearing IsDirty when the screen is flagged to abort.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If
                ' An existing part takes its order type from the row. A new part takes it from the
                ' spawn parameters on the first pass and keeps its current value after that.
                If .PartID.HasValue Then .OrderTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Part.Fields.ORDERTYPEID)
                If Not .PartID.HasValue AndAlso Not _cfg.IsInitialised Then .OrderTypeID = _cfg.SpawnParameters.OrderTypeID

                If .PartID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Part.Fields.ISACTIVE)
                ' New parts start with the active box ticked.
                If Not .PartID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
                If .PartID.HasValue Then .PartCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Part.Fields.PARTCODE)
                If .PartID.HasValue Then .PartDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Part.Fields.PARTDETAILS)
                If .PartID.HasValue Then .PartNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Part.Fields.PARTNAME)
                If .PartID.HasValue Then .PartRemarksTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Part.Fields.PARTREMARKS)
                If .PartID.HasValue Then .OrderTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Part.Fields.ORDERTYPENAME)

                ' A new part has no row, so the order type name is looked up separately. For
                ' example, PartID Nothing with OrderTypeID 5 shows the name from
                ' OrderType.Get(False, 5).
                If Not .PartID.HasValue AndAlso .OrderTypeID.HasValue Then
                    .OrderTypeNameTextBox.Value = CType(APSV.DataLayer.OrderType.Get(False, .OrderTypeID), CacheItem).GetSingleValue(Of String)(Silos.OrderType.Fields.ORDERTYPENAME)
                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when the refresh completes without an exception or an early exit.
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub
#End Region

#Region "Save Methods"
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                ' Collected messages are shown one per line in a single box, and the function
                ' returns True only when the list is empty.
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                Return errorMessages.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim procResult As ProcResult = APSV.DataLayer.Part.Save(.OrderTypeID, .PartCodeTextBox.Value, .PartDetailsTextBox.Value, .PartID, .PartNameTextBox.Value, .PartRemarksTextBox.Value, .IsActiveCheckBox.IsChecked)
                If procResult.Success Then
                    ' Keeping the returned ID means later refreshes reload the saved row and
                    ' Delete targets it.
                    .PartID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged, but the user message is shown for
                    ' every failure.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function

        Public Function Delete() As Boolean
            ' Deletes by the current PartID and returns True with no message when it succeeds.
            Dim procResult = APSV.DataLayer.Part.Delete(_cfg.Fields.PartID)
            If procResult.Success Then Return True

            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            Return False
        End Function
#End Region

    End Class

End Namespace
