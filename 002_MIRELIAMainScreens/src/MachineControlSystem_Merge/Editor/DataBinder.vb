' Loads the record being merged and the list of merge targets into SCREENDATA and the Fields, then
' performs the merge on save. RefreshControls does the loading: on the first pass it clears the
' controls and takes the ID from the spawn parameters, calls LoadScreenData, then fills the name
' box and the target combo box. Main_PreSave is then followed by Main_Save, which runs the merge
' and stores the returned ID back into Fields.
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace MachineControlSystem_Merge.Editor
Public Class DataBinder

    ''' <summary>
    ''' Cleared after each completed refresh and after each successful save; Configuration.Refresh
    ''' reloads the controls while this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Private ReadOnly _cfg As Configuration


    Public Sub New(ByVal configuration As Configuration)
        ' *********************************************************************
        ' *********************************************************************
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Fills SCREENDATA.CacheItem from Fields.MachineControlSystemID. With no ID the cache is
    ''' cleared. A failed read or a result that is not exactly one row throws ScreenDataException,
    ''' which Configuration.Refresh turns into abort-and-close.
    ''' </summary>
    Private Sub LoadScreenData()

        ' ***************************************************************************
        ' ***************************************************************************
        With _cfg.Fields
            ' *********************************************************************
            ' LOAD THE BUSINESS DATA
            ' *********************************************************************
            If .MachineControlSystemID.HasValue Then
                ' Fetches the single record whose name fills the text box and, through
                ' GetScreenSubTitle, the header subtitle.
                Dim ci = APSV.DataLayer.MachineControlSystem.Get(False, .MachineControlSystemID)

                If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci, False, False)
                If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True, False)

                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With


    End Sub

    Public Sub RefreshControls()

        ' ***************************************************************************
        ' ***************************************************************************
        With _cfg.Fields
            ' ***************************************************************************
            ' SUPPRESS EVENTS DURING INITIALISATION
            ' ***************************************************************************
            WFSV.IsSuppressEvents = True
            ' Try/Finally turns event suppression back off even when a load throws, so the
            ' screen's events are not left silenced.
            Try
            ' *********************************************************************
            ' RESET THE KEY CONTROLS 
            ' *********************************************************************
            If Not _cfg.IsInitialised Then
                ' *********************************************************************
                ' RESET LOOKUP COMBOBOXES
                ' *********************************************************************
                .MachineControlSystemID = Nothing
                ' These clears only run before initialisation, so later refreshes keep the current
                ' ID and selection rather than resetting to the spawn parameters.
                .MachineControlSystemNameTextBox.Value = Nothing
                .NewMachineControlSystemIDComboBox.SelectedValue = Nothing
                ' *********************************************************************
                ' ***************************************************************************
                .MachineControlSystemID = _cfg.SpawnParameters.MachineControlSystemID
            End If
            ' ***************************************************************************
            LoadScreenData()
            ' ***************************************************************************
            ' POPULATE THE FIELDS (MAIN CONTROLS) FROM THE PRIMARY RECORD AND DETAIL RECORDS
            ' ***************************************************************************      
            If _cfg.IsAbortAndClose Then
                ' On this path IsDirty is not cleared, so the next Refresh reloads again.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            ' ***************************************************************************
            ' ***************************************************************************
            ' INITIALISE THE RELATED COMBOBOXES (IN DATA-BOUND FORMAT)
            ' ***************************************************************************
            ' ***************************************************************************
            If .MachineControlSystemID IsNot Nothing Then
                ' Only read when an ID is present, because CacheItem is Nothing otherwise and
                ' GetSingleValue would be called on Nothing.
                .MachineControlSystemNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMNAME, True)
            End If

            ' The list is fetched again on every refresh, and its first argument depends on
            ' whether an ID is loaded.
            SCREENDATA.NewMachineControlSystemIDComboBox_CACHEITEM = APSV.DataLayer.MachineControlSystem.Get(.MachineControlSystemID Is Nothing, Nothing)

            If Not SCREENDATA.NewMachineControlSystemIDComboBox_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(SCREENDATA.NewMachineControlSystemIDComboBox_CACHEITEM, False, False)
            End If

            ' The combo box shows names and returns IDs as its selected value, which Main_Save
            ' passes as the merge target.
            .NewMachineControlSystemIDComboBox.Initialize(SCREENDATA.NewMachineControlSystemIDComboBox_CACHEITEM.Data, Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMID, Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMNAME)


            Finally
                WFSV.IsSuppressEvents = False
            End Try
            ' Clearing the flag here lets Configuration.Refresh skip the reload until the flag is
            ' set again or the cache stops being valid.
            Me.IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Called from ShowScreen after the bindings are refreshed; it currently records no starting
    ''' values.
    ''' </summary>
    Public Sub SetControlInitialValues()
        ' ***************************************************************************
        ' ***************************************************************************
    End Sub

    ''' <summary>
    ''' Returns the name box's current text, so the subtitle follows whatever RefreshControls last
    ''' loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        ' ***************************************************************************
        ' ***************************************************************************
        Return _cfg.Fields.MachineControlSystemNameTextBox.Value
    End Function

    ''' <summary>
    ''' Nothing is added to the list, so it stays empty, no message box appears and the function
    ''' returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        ' *********************************************************************
        ' *********************************************************************
        Dim errors As New List(Of String)

        With _cfg.Fields
            ' *********************************************************************
            ' NO PRE-SAVE VALIDATION PERORMED ON THIS SCREEN
            ' *********************************************************************
        End With

        ' *********************************************************************
        ' POP UP THE VALIDATION ERRORS
        ' *********************************************************************
        If errors.Count > 0 Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
        End If

        Return errors.Count = 0
    End Function

    Public Function Main_Save() As Boolean
        ' *********************************************************************
        ' *********************************************************************
        With _cfg.Fields
            ' Merges the record in MachineControlSystemID into the ID chosen in the combo box.
            Dim result = APSV.DataLayer.MachineControlSystem_MergeDuplicate.Execute(.MachineControlSystemID, .NewMachineControlSystemIDComboBox.SelectedValue)

            If result.Success Then
                ' On success the screen's ID becomes the returned value, and the dirty flag is
                ' cleared.
                .MachineControlSystemID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, but the user message
                ' is shown for every failure.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With

    End Function

End Class

End Namespace
