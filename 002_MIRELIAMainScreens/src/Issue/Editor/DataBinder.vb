' Moves issue data between the cached screen data and the editor's Fields holder, and sends it
' back on save. RefreshControls fills the field values in one of two ways: from the cached issue
' row in SCREENDATA.CacheItem when an IssueID exists, or from defaults and spawn parameters for a
' new issue on its first refresh. It also resolves the client's display name and loads the machine
' list for the chosen client. IsDirty is the shared state here: a completed refresh and a
' successful save both reset it. Main_PreSave reports validation messages, and Main_Save calls the
' issue save and records the returned ID.
Namespace Issue.Editor

Public Class DataBinder

#Region " Declarations "

    ''' <summary>
    ''' Shared configuration that gives access to Fields, SpawnParameters and the IsInitialised,
    ''' IsAbortAndClose and HasRowVersionValidation flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Nothing in this class sets this to True; it is only cleared, after a completed refresh and
    ''' after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        'Control Initializations.

        IsDirty = False

    End Sub

#End Region

#Region " Load Screen Data "

    Private Sub LoadScreenData()

        'Currently no screen data procs, just fetching data of combo box sources.

    End Sub

#End Region

#Region " Refresh Controls "

    Public Sub RefreshControls()

        With _cfg.Fields

            ' The global suppress flag stays raised while values are assigned from code, and the
            ' Finally block lowers it again even if a data call throws.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            'Set field values.

            If Not _cfg.IsInitialised Then

                ' Until the configuration is initialised, every bound value is cleared first, so
                ' stale values cannot survive into a new issue.
                .ActionPriorityID = Nothing
                .DueDate = Nothing
                .IssueDetails = Nothing
                .IssueID = Nothing
                .ClientID = Nothing
                .IssueTitleTextBox.Value = Nothing
                .MachineIDComboBox.SelectedValue = Nothing

            End If

            LoadScreenData()

            ' An abort leaves early with the flag lowered and skips the IsDirty reset at the end.
            If _cfg.IsAbortAndClose Then CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False : Exit Sub

            'Set control values (control is then set to current value).

            If .IssueID.HasValue Then

                ' For an existing issue, each value is read from the single cached issue row using
                ' its column constant.
                .ActionPriorityID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Issue.Fields.ACTIONPRIORITYID, True)

            End If

            ' For a new issue, the defaults apply only before initialisation: priority becomes 3,
            ' and the client and machine come from SpawnParameters. Later refreshes keep what the
            ' user entered.
            If Not .IssueID.HasValue Then

                If Not _cfg.IsInitialised Then

                    .ActionPriorityID = 3

                Else

                End If

            End If

            If .IssueID.HasValue Then

                .DueDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.Issue.Fields.DUEDATE, True)

            End If

            If .IssueID.HasValue Then

                .IssueDetails = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Issue.Fields.ISSUEDETAILS, True)

            End If

            If .IssueID.HasValue Then

                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Issue.Fields.CLIENTID, True)

            End If

            If Not .IssueID.HasValue Then

                If Not _cfg.IsInitialised Then

                    .ClientID = _cfg.SpawnParameters.ClientID

                Else

                End If

            End If

            ' This must follow the ClientID assignments, because the displayed name is looked up
            ' from ClientID.
            ClientIDSelector_SetDisplayValue()

            If .IssueID.HasValue Then

                .IssueTitleTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Issue.Fields.ISSUETITLE, True)

            End If

            ' Example: with ClientID 7, the combo becomes Enabled and is filled with client 7's
            ' machines, which are also kept in SCREENDATA for IsValid. With no client, it becomes
            ' ReadOnly and no list is loaded.
            If .ClientID.HasValue Then

                .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                SCREENDATA.MachineIDComboBox_CACHEITEM =
                    Common.Helpers.APSV.DataLayer.Machine_SimpleList.Get(.ClientID, True, Nothing, Nothing)

                ' A failed machine list load throws a ScreenDataException instead of leaving the
                ' combo half-filled.
                If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM, False, False)

                .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)

            Else

                .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            End If

            ' The selected machine is set after Initialize, so the value is matched against the
            ' freshly loaded list.
            If .IssueID.HasValue Then

                .MachineIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Issue.Fields.MACHINEID, True)

            End If

            If Not .IssueID.HasValue Then

                If Not _cfg.IsInitialised Then

                    .MachineIDComboBox.SelectedValue = _cfg.SpawnParameters.MachineID

                Else

                End If

            End If

            Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            IsDirty = False

        End With

    End Sub

#End Region

#Region " Set Control Initial Values "

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region " Specific Field Bind Processes "

#Region " ClientIDSelector "

    ''' <summary>
    ''' Looks the client up by ID and shows the CLIENTNAME of the first returned row. No ID or no
    ''' rows clears the text, and a failed lookup throws ScreenDataException.
    ''' </summary>
    Public Sub ClientIDSelector_SetDisplayValue()

        With _cfg.Fields

            If .ClientID.HasValue Then

                Dim clientResult = Common.Helpers.APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                If Not clientResult.Success Then Throw New Common.Structures.ScreenDataException(clientResult, False, False)
                Dim dt As DataTable = clientResult.Data

                If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then

                    .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString

                Else

                    .ClientIDSelector.Value = Nothing

                End If

            Else

                .ClientIDSelector.Value = Nothing

            End If

        End With

    End Sub

#End Region

#End Region

#Region " Pre Save Validation "

    ''' <summary>
    ''' Returns True when the message list is empty; otherwise it shows all messages in one box,
    ''' joined by newlines, and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim ValidationErrors As New List(Of String)

            If ValidationErrors.Count > 0 Then

                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, ValidationErrors), False)

            End If

            Return (ValidationErrors.Count = 0)

        End With

    End Function

#End Region

#Region " Main_Save "

    ''' <summary>
    ''' Sends every bound value to the issue save. On success, IssueID takes the returned value, so
    ''' later refreshes treat the issue as existing, and IsDirty is cleared. On failure,
    ''' non-validation errors are logged, the user message is shown and IsDirty is left unchanged.
    ''' Both paths record the row-version flag on the configuration.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim ProcResult As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.Issue.Save(.ActionPriorityID, .DueDate, .IssueDetails, .IssueID, CStr(.IssueTitleTextBox.Value), .MachineIDComboBox.SelectedValue)

            If ProcResult.Success Then

                .IssueID = ProcResult.ReturnValue

                IsDirty = False 'Everything as saved OK.

            Else

                If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)

                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)

            End If

            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            Return ProcResult.Success

        End With

    End Function

#End Region

End Class

End Namespace
