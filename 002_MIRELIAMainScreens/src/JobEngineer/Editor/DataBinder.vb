' Loads a job-engineer record from SCREENDATA.CacheItem into the editor's Fields, and saves those
' values back through the data layer. RefreshControls suppresses events while it works. It blanks
' the fields on a screen that is not yet initialised, then fills them from the cached record when
' JobEngineerID is set, or from spawn defaults when it is not. It then loads the engineer list
' into the combo box and picks the selected engineer. Main_Save sends every field to
' JobEngineer.Save and keeps the returned ID.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.Helpers

Namespace JobEngineer.Editor
  Public Class DataBinder
#Region "Properties"

    ''' <summary>
    ''' Configuration shared with Fields. It carries the field holder, the initialised and abort
    ''' flags, the spawn parameters and the row-version flag set after a save.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared in the constructor, at the end of RefreshControls and after a successful save. No
    ''' code here sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New(ByVal configuration As Configuration)

      Me._cfg = configuration
      Me.IsDirty = False

    End Sub

#End Region

#Region "Load Screen Data"

    Private Sub LoadScreenData()

    End Sub

#End Region

#Region "Populate Controls"

    ''' <summary>
    ''' Callers can run this more than once. Each pass re-reads the cached record and fetches the
    ''' engineer list again.
    ''' </summary>
    Public Sub RefreshControls()

      With Me._cfg.Fields

        ' Stops the assignments below from raising change handlers. The Finally block turns
        ' suppression back off even when an exception is thrown.
        Settings.WFSV.IsSuppressEvents = True
        Try

        ' Fields are wiped only on first load. An initialised screen with no JobEngineerID keeps
        ' the values it already holds.
        If Not _cfg.IsInitialised Then
          .AcceptanceCustomerContactID = Nothing
          .CustomerRemarks = Nothing
          .EngineerRemarks = Nothing
          .IsMachineFullyOperational = False
          .IsSafetyFunctionsOperational = False
          .JobEngineerID = Nothing
          .JobID = Nothing
          .ReportIssueDate = Nothing
          .EngineerUIDComboBox.SelectedValue = Nothing
        End If

        Me.LoadScreenData()
        ' Returning here still runs the Finally block. It skips the IsDirty reset at the end.
        If _cfg.IsAbortAndClose Then
          Settings.WFSV.IsSuppressEvents = False
          Return ' ABORT.
        End If

        ' -----------------------------------------------------------------------
        ' Use of class level constants to safely store data field names in cache
        ' and control binding.
        ' -----------------------------------------------------------------------

        If .JobEngineerID IsNot Nothing Then .AcceptanceCustomerContactID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.JobEngineer.Fields.ACCEPTANCECUSTOMERCONTACTID, True)
        ' A non-null JobEngineerID marks an existing record, so each column is read from the
        ' cached item. A null ID leaves the field as set above.
        If .JobEngineerID IsNot Nothing Then .CustomerRemarks = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.JobEngineer.Fields.CUSTOMERREMARKS, True)
        If .JobEngineerID IsNot Nothing Then .EngineerRemarks = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.JobEngineer.Fields.ENGINEERREMARKS, True)
        If .JobEngineerID IsNot Nothing Then .IsMachineFullyOperational = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.JobEngineer.Fields.ISMACHINEFULLYOPERATIONAL, True)
        ' For a new record on first load, both status flags start as False rather than Nothing.
        ' Main_Save reads them with .Value.
        If .JobEngineerID Is Nothing Then If Not _cfg.IsInitialised Then .IsMachineFullyOperational = False
        If .JobEngineerID IsNot Nothing Then .IsSafetyFunctionsOperational = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.JobEngineer.Fields.ISSAFETYFUNCTIONSOPERATIONAL, True)
        If .JobEngineerID Is Nothing Then If Not _cfg.IsInitialised Then .IsSafetyFunctionsOperational = False
        If .JobEngineerID IsNot Nothing Then .JobID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.JobEngineer.Fields.JOBID, True)
        If .JobEngineerID Is Nothing Then If Not _cfg.IsInitialised Then .JobID = _cfg.SpawnParameters.JobID
        If .JobEngineerID IsNot Nothing Then .ReportIssueDate = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.JobEngineer.Fields.REPORTISSUEDATE, True)

        .EngineerUIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        ' The engineer list is stored in SCREENDATA so that IsValid can check its expiry. A failed
        ' fetch throws ScreenDataException before the combo box is filled.
        SCREENDATA.EngineerUIDComboBox_CACHEITEM = APSV.DataLayer.Engineer.Get()
        If Not SCREENDATA.EngineerUIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.EngineerUIDComboBox_CACHEITEM, False, False)

        ' -----------------------------------------------------------------------
        ' Use of class level constants to safely store data field names in cache
        ' and control binding.
        ' -----------------------------------------------------------------------

        .EngineerUIDComboBox.Initialize(SCREENDATA.EngineerUIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Engineer.Fields.ENGINEERUID, Common.DAL.Silos.Engineer.Fields.ENGINEERUSERDISPLAYNAME)
        ' An existing record selects its stored engineer. A new record with a JobID selects the
        ' job's default engineer. With neither, the selection keeps its current value.
        If .JobEngineerID IsNot Nothing Then .EngineerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.JobEngineer.Fields.ENGINEERUID, True)
        If .JobEngineerID Is Nothing Then If .JobID IsNot Nothing Then .EngineerUIDComboBox.SelectedValue = CType(APSV.DataLayer.Job.Get(.JobID), Common.DAL.Framework.CacheItem).GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.DEFAULTENGINEERUID, True)

        Finally
          Settings.WFSV.IsSuppressEvents = False
        End Try
        ' Values assigned during loading are not counted as user edits.
        Me.IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Main Save and Cancel"

    ''' <summary>
    ''' Joins any collected messages with CR LF, shows them in one message box, and returns True
    ''' only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With Me._cfg.Fields

        Dim errorMessageList As New List(Of String)

        If errorMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ChrW(13) & ChrW(10), errorMessageList), False)

        Return errorMessageList.Count = 0

      End With

    End Function

    Public Function Main_Save() As Boolean

      With Me._cfg.Fields

        Dim opResult As Common.DAL.Framework.ProcResult
        ' Both status flags must hold a value here, because .Value is read. The combo box's
        ' SelectedValue is passed as the engineer.
        opResult = APSV.DataLayer.JobEngineer.Save(.AcceptanceCustomerContactID, .CustomerRemarks, .EngineerRemarks, .EngineerUIDComboBox.SelectedValue, .IsMachineFullyOperational.Value, .IsSafetyFunctionsOperational.Value, .JobEngineerID, .JobID, .ReportIssueDate)

        If opResult.Success Then

          ' The returned ID is stored so that later refreshes and saves treat the record as
          ' existing. For example, a new record with JobEngineerID Nothing gets the ID assigned by
          ' the save.
          .JobEngineerID = opResult.ReturnValue
          Me.IsDirty = False

        Else

          ' Only non-validation failures are logged. Every failure shows its user message.
          If opResult.IsNotValidation Then MainForm.LogScreenProcResultError(opResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\JobEngineer\JobEngineer.Editor\DataBinder.vb", "Main_Save")
          MessageBoxHelper.ShowOK(opResult.UserErrorMessage(Nothing, Nothing), False)

        End If

        ' Copied on success and on failure alike.
        Me._cfg.HasRowVersionValidation = opResult.HasRowVersionValidation

        Return opResult.Success

      End With

    End Function

#End Region

  End Class
End Namespace
