' Binds one job's data to a details screen and writes the edits back through the data layer.
' RefreshControls has LoadScreenData place the job row in SCREENDATA.CacheItem, then copies its
' columns into _cfg.Fields and the controls while Settings.WFSV.IsSuppressEvents is True. Each
' Refresh_ grid method loads its rows, adds five row-status columns and merges back rows that
' failed the last save of that grid. The header save methods post field and control values. The
' grid save methods post rows flagged deleted or changed and copy each failure into the grid's
' ErrorData, which the next refresh of that grid shows once and then clears.
Option Explicit On

Imports CloudStreet.WinForms
Imports System.Runtime.CompilerServices
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Helpers

Namespace Job.Details

    ''' <summary>
    ''' Keeps no loaded data itself beyond a dirty flag. Every value, control, flag and custom
    ''' handler is reached through the configuration, and fetched data is kept in shared holders
    ''' such as SCREENDATA and the per-grid _DATA objects, so several methods here read what another
    ''' one stored.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Screen configuration passed in once. Every method works through its Fields, and some
        ''' also read or set IsInitialised, IsAbortAndClose, SpawnParameters, CustomMethods,
        ''' CustomMethodResult and HasRowVersionValidation on it, so this object carries the
        ''' screen's state between calls.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared by the constructor, by RefreshControls when it completes normally, and by each
        ''' header save that succeeds; no method in this class sets it to True, so any True value
        ''' comes from outside.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration and clears the dirty flag; nothing is fetched until
        ''' RefreshControls or one of the Refresh_ grid methods is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            MyBase.New()
            _cfg = configuration

            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the job named by Fields.JobID and leaves it in SCREENDATA.CacheItem for
        ''' RefreshControls to read. Problems are raised as ScreenDataException rather than
        ''' returned, so the Try/Finally in RefreshControls unwinds and lifts event suppression
        ''' before the exception leaves.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                If .JobID IsNot Nothing Then
                    Dim jobCacheItem As CacheItem = APSV.DataLayer.Job.Get(.JobID)
                    ' A failed fetch is raised with both flags False, the same form used for every
                    ' failed load in this class.
                    If jobCacheItem.Success = False Then
                        Throw New ScreenDataException(jobCacheItem, False, False)
                    End If
                    ' Zero rows and more than one row both land here; the second flag is True only
                    ' in this case, which lets the exception tell a row-count problem apart from a
                    ' failed call.
                    If jobCacheItem.IsSingleRow = False Then
                        Throw New ScreenDataException(jobCacheItem, True, False)
                    Else
                        ' Even a single returned row is refused when its JOBID column is null, so
                        ' the cache never holds a row without a key; the fetch's parameter text is
                        ' passed with the message.
                        If jobCacheItem.Data.Rows(0).Field(Of Integer?)(Silos.Job.Fields.JOBID) Is Nothing Then
                            Throw New ScreenDataException($"{"An error occurred while"} filtering results for 'Service_JobEngineerIDFilterComboBox': 'JobID' is NULL", False, True, Nothing, jobCacheItem.ParameterText)
                        Else
                            ' Stored only after all three checks pass; if any check throws, the
                            ' previous cache item is left in place.
                            SCREENDATA.CacheItem = jobCacheItem
                        End If
                    End If

                Else
                    ' With no job the cache is emptied, so a row from an earlier job cannot be
                    ' read on the new-job path; this is why every read in RefreshControls is
                    ' guarded by JobID.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Fills the screen from the job. On the first call, with IsInitialised False, it clears
        ''' every field and control and takes JobID from SpawnParameters; later calls keep the
        ''' current JobID, which is how a job given an ID by Main_Save is reloaded. It then loads
        ''' the row, copies columns when a job exists, falls back to defaults or the selected
        ''' engineer's row when none does, and binds the contact list for the job's client.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Set before any value is written so the assignments below do not fire the
                ' screen's change handling; the Finally further down clears it again even when
                ' LoadScreenData or a data-layer call throws.
                Settings.WFSV.IsSuppressEvents = True
                Try

                ' IsInitialised is read here and in the many first-pass branches below but never
                ' set in this class, so the first-pass defaults apply until the caller changes
                ' that flag.
                If _cfg.IsInitialised = False Then

                    ' NULL ALL NON-DB FIELDS
                    '=====================================================================
                    .ClientID = Nothing
                    ' Non-database fields are blanked so that nothing from a previously shown job
                    ' survives into the new load; the Boolean ones are set to False rather than
                    ' Nothing.
                    .GeneralComments = Nothing
                    .IsJobClosed = False
                    .IsNewPMService = False
                    .IsNotClosed = False
                    .IsNotCompleteAndPMService = False
                    .IsNotCompleteAndService = False
                    .JobClosedByUID = Nothing
                    .JobClosedDate = Nothing
                    ' JobID is blanked with the rest and then reset from the spawn parameters at
                    ' the end of this block, so the blank value is never read.
                    .JobID = Nothing
                    .JobNumber = Nothing
                    .JobStatusID = Nothing
                    .JobTypeID = Nothing
                    .MachineCOANo = Nothing
                    .MachineID = Nothing
                    .MachineLadder = Nothing
                    .MachineMainASoftware = Nothing
                    .MachineMainBSoftware = Nothing
                    .MachineNCControlUnit = Nothing
                    .MachineNCModel = Nothing
                    .MachineNCSerialNo = Nothing
                    .MachineOEMNo = Nothing
                    .SubtitleText = Nothing
                    .TrafficLightID = Nothing
                    .WarrantyEndDate = Nothing
                    .WarrantyStartDate = Nothing


                    ' CLEAR ALL CONTROLS ON THE SCREEN EXPLICITLY
                    '====================================================================
                    .ClientNameTextBox.Value = Nothing
                    ' Controls are cleared one by one as well, because the save methods read
                    ' control values directly; after a first pass no text from an earlier job can
                    ' be sent.
                    .ClientOrderNumberTextBox.Value = Nothing
                    .CreatedDateTimeTextBox.Value = Nothing
                    .FullJobNumberTextBox.Value = Nothing
                    .IsRepairCheckBox.IsChecked = False
                    .IsSoftwareUpgradeCheckBox.IsChecked = False
                    .IsWarrantyCheckBox.IsChecked = False
                    .JobCreatedByUserDisplayNameTextBox.Value = Nothing
                    .JobDateDatePicker.Value = Nothing
                    .JobStatusNameTextBox.Value = Nothing
                    .JobTypeNameTextBox.Value = Nothing
                    .MachineControlSystemNameTextBox.Value = Nothing
                    .MachineFullNameTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .COANoTextBox.Value = Nothing
                    .LadderTextBox.Value = Nothing
                    .MainASoftwareTextBox.Value = Nothing
                    .MainBSoftwareTextBox.Value = Nothing
                    .NCControlUnitTextBox.Value = Nothing
                    .NCModelTextBox.Value = Nothing
                    .NCSerialNoTextBox.Value = Nothing
                    .OEMNoTextBox.Value = Nothing

                    ' These two type IDs are cleared here and given fixed values later in the same
                    ' pass, so after a first refresh they are never left empty.
                    .MachineInstallationTypeID_Lathe = Nothing
                    .MachineInstallationTypeID_MachiningCentre = Nothing
                    .IsNotComplete = False
                    .EngineerUID = Nothing
                    .JobEngineerID = Nothing

                    ' The service section's checkboxes, text boxes and date are cleared here too;
                    ' for a new job they may be refilled below from the selected engineer's row.
                    .IsCompleteCheckBox.IsChecked = False
                    .AcceptanceEngineerTextBox.Value = Nothing
                    .CustomerRemarksTextBox.Value = Nothing
                    .EngineerRemarksTextBox.Value = Nothing
                    .IsMachineFullyOperationalCheckBox.IsChecked = False
                    .IsSafetyFunctionsOperationalCheckBox.IsChecked = False
                    .ReportIssueDateDatePicker.Value = Nothing
                    ' The contact combo's selection is dropped before its list may be rebound for
                    ' the job's client further down.
                    .AcceptanceCustomerContactIDComboBox.SelectedValue = Nothing
                    ' Nothing here sends the rest of the method down the new-job branches; a value
                    ' makes LoadScreenData fetch that job.
                    .JobID = _cfg.SpawnParameters.JobID

                End If

                ' Throws on any load failure; the exception leaves the method, skipping the field
                ' copies and the IsDirty reset, with only the Finally running.
                LoadScreenData()

                ' When the screen has been marked to abort, nothing more is bound; the Return
                ' still runs the Finally, and IsDirty keeps its old value because the reset sits
                ' after End Try.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Return
                End If


                'SET ALL FIELD AND CONTROL VALUES FROM LOADED SCREEN DATA
                '================================================================================================
                If .JobID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.CLIENTID, True)
                ' Every read is guarded by JobID because CacheItem is Nothing for a new job;
                ' GetSingleValue takes the named column of the single row and converts it to the
                ' requested type.
                If .JobID IsNot Nothing Then .GeneralComments = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.GENERALCOMMENTS, True)

                ' Boolean columns are read with Of Boolean, not a nullable type, so when a job is
                ' loaded the field always gets True or False.
                If .JobID IsNot Nothing Then .IsJobClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISJOBCLOSED, True)
                ' For a new job the flag is forced to False only on the first pass; on later
                ' passes without a job it keeps whatever value the screen holds. The same pair of
                ' statements is used for each Boolean field and checkbox that follows.
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsJobClosed = False
                    End If
                End If

                ' Same pattern as the closed flag: a stored value for a loaded job, False on a
                ' first pass with no job.
                If .JobID IsNot Nothing Then .IsNewPMService = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISNEWPMSERVICE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsNewPMService = False
                    End If
                End If

                If .JobID IsNot Nothing Then .IsNotClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISNOTCLOSED, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsNotClosed = False
                    End If
                End If

                If .JobID IsNot Nothing Then .IsNotCompleteAndPMService = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISNOTCOMPLETEANDPMSERVICE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsNotCompleteAndPMService = False
                    End If
                End If

                If .JobID IsNot Nothing Then .IsNotCompleteAndService = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISNOTCOMPLETEANDSERVICE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsNotCompleteAndService = False
                    End If
                End If

                ' Closing details, numbers, IDs and machine texts are copied as they are; the
                ' nullable types let a null column arrive as Nothing rather than fail.
                If .JobID IsNot Nothing Then .JobClosedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.JOBCLOSEDBYUID, True)
                If .JobID IsNot Nothing Then .JobClosedDate = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Job.Fields.JOBCLOSEDDATE, True)
                If .JobID IsNot Nothing Then .JobNumber = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.JOBNUMBER, True)
                If .JobID IsNot Nothing Then .JobStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.JOBSTATUSID, True)
                If .JobID IsNot Nothing Then .JobTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.JOBTYPEID, True)
                If .JobID IsNot Nothing Then .MachineCOANo = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINECOANO, True)
                If .JobID IsNot Nothing Then .MachineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.MACHINEID, True)
                If .JobID IsNot Nothing Then .MachineLadder = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINELADDER, True)
                If .JobID IsNot Nothing Then .MachineMainASoftware = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINEMAINASOFTWARE, True)
                If .JobID IsNot Nothing Then .MachineMainBSoftware = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINEMAINBSOFTWARE, True)
                If .JobID IsNot Nothing Then .MachineNCControlUnit = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINENCCONTROLUNIT, True)
                If .JobID IsNot Nothing Then .MachineNCModel = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINENCMODEL, True)
                If .JobID IsNot Nothing Then .MachineNCSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINENCSERIALNO, True)
                If .JobID IsNot Nothing Then .MachineOEMNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINEOEMNO, True)
                ' The subtitle is kept in a field, not a control, and is what GetScreenSubTitle
                ' returns.
                If .JobID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.SUBTITLETEXT, True)
                If .JobID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Job.Fields.TRAFFICLIGHTID, True)
                If .JobID IsNot Nothing Then .WarrantyEndDate = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Job.Fields.WARRANTYENDDATE, True)
                If .JobID IsNot Nothing Then .WarrantyStartDate = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Job.Fields.WARRANTYSTARTDATE, True)
                ' From here values go straight into controls rather than fields, so they are what
                ' the save methods later read back.
                If .JobID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.CLIENTNAME, True)
                If .JobID IsNot Nothing Then .ClientOrderNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.CLIENTORDERNUMBER, True)
                ' A nullable DateTime is written into a text box; a job with no creation time
                ' leaves it empty.
                If .JobID IsNot Nothing Then .CreatedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Job.Fields.CREATEDDATETIME, True)
                If .JobID IsNot Nothing Then .FullJobNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.FULLJOBNUMBER, True)

                ' Same first-pass default rule as the Boolean fields above, applied to a checkbox.
                If .JobID IsNot Nothing Then .IsRepairCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISREPAIR, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsRepairCheckBox.IsChecked = False
                    End If
                End If

                ' Loaded for an existing job; on a first pass with no job it is set to False just
                ' below, which makes the handler call that follows run with False.
                If .JobID IsNot Nothing Then .IsSoftwareUpgradeCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISSOFTWAREUPGRADE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsSoftwareUpgradeCheckBox.IsChecked = False
                    End If
                End If
                ' For a new job whose checkbox holds a value, the custom toggle handler is called
                ' directly with Nothing as the event arguments, since the value was set in code;
                ' its result is kept in _cfg.CustomMethodResult.
                If .JobID Is Nothing Then
                    ' On a first pass the checkbox was just set to False, so it is not Nothing and
                    ' the handler always runs on that pass.
                    If .IsSoftwareUpgradeCheckBox.IsChecked IsNot Nothing Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.IsSoftwareUpgradeCheckBox_ToggleStateChanged(.IsSoftwareUpgradeCheckBox, Nothing)

                        ' Only a result that carries a message interrupts the refresh with a
                        ' dialog; a result without one is kept silently.
                        If _cfg.CustomMethodResult.HasMessage Then
                            Call MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    End If
                End If

                If .JobID IsNot Nothing Then .IsWarrantyCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISWARRANTY, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsWarrantyCheckBox.IsChecked = False
                    End If
                End If

                If .JobID IsNot Nothing Then .JobCreatedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.JOBCREATEDBYUSERDISPLAYNAME, True)
                ' The picker gets a nullable DateTime, so a job without a date shows an empty
                ' picker.
                If .JobID IsNot Nothing Then .JobDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Job.Fields.JOBDATE, True)
                ' For a new job whose date picker already has a value, UpdateIsWarranty is called
                ' directly with the picker as sender; while the picker is empty the call is
                ' skipped.
                If .JobID Is Nothing Then
                    If .JobDateDatePicker.Value IsNot Nothing Then
                        ' The result replaces the one stored by the software-upgrade handler
                        ' above, so only the latest handler result stays in
                        ' _cfg.CustomMethodResult.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateIsWarranty(.JobDateDatePicker, Nothing)

                        If _cfg.CustomMethodResult.HasMessage Then
                            Call MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    End If
                End If

                ' Display names and machine detail text boxes come straight from the job row; with
                ' no job they keep what the first pass or an earlier refresh left.
                If .JobID IsNot Nothing Then .JobStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.JOBSTATUSNAME, True)
                If .JobID IsNot Nothing Then .JobTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.JOBTYPENAME, True)
                If .JobID IsNot Nothing Then .MachineControlSystemNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINECONTROLSYSTEMNAME, True)
                If .JobID IsNot Nothing Then .MachineFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MACHINEFULLNAME, True)
                If .JobID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.NOTES, True)
                If .JobID IsNot Nothing Then .COANoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.COANO, True)
                If .JobID IsNot Nothing Then .LadderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.LADDER, True)
                If .JobID IsNot Nothing Then .MainASoftwareTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MAINASOFTWARE, True)
                If .JobID IsNot Nothing Then .MainBSoftwareTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.MAINBSOFTWARE, True)
                If .JobID IsNot Nothing Then .NCControlUnitTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.NCCONTROLUNIT, True)
                If .JobID IsNot Nothing Then .NCModelTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.NCMODEL, True)
                If .JobID IsNot Nothing Then .NCSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.NCSERIALNO, True)
                If .JobID IsNot Nothing Then .OEMNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Job.Fields.OEMNO, True)

                ' The lathe type ID is 1 on a first pass whether or not a job is loaded, so the
                ' two branches give the same result; Refresh_MachineInstallation_LatheGrid sends
                ' this value with MachineID to pick the lathe rows.
                If .JobID IsNot Nothing Then
                    If _cfg.IsInitialised = False Then
                        .MachineInstallationTypeID_Lathe = 1  ' LATHE
                    End If
                End If

                ' New-job branch of the same assignment; on later passes neither branch runs, so
                ' the type ID set on the first pass is kept.
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .MachineInstallationTypeID_Lathe = 1  ' LATHE
                    End If
                End If

                ' The machining-centre type ID likewise becomes 2 on a first pass in both branches
                ' and is what Refresh_MachineInstallation_MachiningCentreGrid sends to the data
                ' layer.
                If .JobID IsNot Nothing Then
                    If _cfg.IsInitialised = False Then
                        .MachineInstallationTypeID_MachiningCentre = 2  ' MACHINING CENTRE
                    End If
                End If

                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .MachineInstallationTypeID_MachiningCentre = 2  ' MACHINING CENTRE
                    End If
                End If

                ' Stored flag for a loaded job, False on a first pass with no job, as for the
                ' other Boolean fields.
                If .JobID IsNot Nothing Then .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISNOTCOMPLETE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsNotComplete = False
                    End If
                End If

                ' For a new job the engineer section comes from the engineer chosen in the service
                ' filter combo, one JobEngineer.Get call per value. When a job is loaded these
                ' lines are skipped, and RefreshTabDataChildFilters_ServiceTab fills the same
                ' fields from the selection.
                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Here the selected ID goes first and Nothing second, and GetSingleValue
                        ' reads one column of the result; RefreshTabFilters_ServiceTab passes
                        ' Nothing first and the JobID second to fill the combo's list.
                        .EngineerUID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.ENGINEERUID, True)
                    End If
                End If

                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Service_Save sends this ID together with EngineerUID, so both are read
                        ' from the same selected engineer as the remarks and flags below.
                        .JobEngineerID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.JOBENGINEERID, True)
                    End If
                End If

                ' Stored completion flag for a loaded job, False on a first pass with no job.
                If .JobID IsNot Nothing Then .IsCompleteCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Job.Fields.ISCOMPLETE, True)
                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsCompleteCheckBox.IsChecked = False
                    End If
                End If

                ' The acceptance engineer's display name comes from the selected engineer's row;
                ' with no selection it keeps its first-pass Nothing or an earlier value.
                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .AcceptanceEngineerTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME, True)
                    End If
                End If

                ' Remarks text from the same engineer row, under the same selection rule.
                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .CustomerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.CUSTOMERREMARKS, True)
                    End If
                End If

                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .EngineerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.ENGINEERREMARKS, True)
                    End If
                End If

                ' Both branches clear this checkbox on a first pass, so a loaded job does not read
                ' it from the job row; for a new job with an engineer selected the step below then
                ' overwrites it.
                If .JobID IsNot Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsMachineFullyOperationalCheckBox.IsChecked = False
                    End If
                End If

                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsMachineFullyOperationalCheckBox.IsChecked = False
                    End If
                End If

                ' Runs after the first-pass clear, so the engineer's stored value wins when one is
                ' selected. Example: first pass, no job, engineer selected whose row holds True:
                ' the checkbox is cleared to False, then set to True.
                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .IsMachineFullyOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.JobEngineer.Fields.ISMACHINEFULLYOPERATIONAL, True)
                    End If
                End If

                ' Same clear-then-override order as the fully-operational checkbox, applied to the
                ' safety-functions flag.
                If .JobID IsNot Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsSafetyFunctionsOperationalCheckBox.IsChecked = False
                    End If
                End If

                If .JobID Is Nothing Then
                    If _cfg.IsInitialised = False Then
                        .IsSafetyFunctionsOperationalCheckBox.IsChecked = False
                    End If
                End If

                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .IsSafetyFunctionsOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.JobEngineer.Fields.ISSAFETYFUNCTIONSOPERATIONAL, True)
                    End If
                End If

                ' Date from the engineer row; SetControlInitialValues copies whatever this leaves
                ' into the picker's initial value.
                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .ReportIssueDateDatePicker.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of DateTime?)(Silos.JobEngineer.Fields.REPORTISSUEDATE, True)
                    End If
                End If


                ' COMBOBOX
                ' - Get and set the data source of the combo, which depends on the client of the job.
                '===================================================================================================================================================='
                If .ClientID IsNot Nothing Then
                    ' The contact list depends on the job's client, so it needs ClientID, which
                    ' was read from the job row above. With no client the combo stays at ReadOnly
                    ' permission and is not filled.
                    .AcceptanceCustomerContactIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    ' Loads the contacts of the job's client; the second argument is True exactly
                    ' when no job is loaded. The result is kept in SCREENDATA so it outlives this
                    ' call.
                    SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(.ClientID, (.JobID Is Nothing), Nothing)

                    ' The combo holds CONTACTID as its value and shows CONTACTSHORTNAME, so every
                    ' SelectedValue assignment in this class must be a contact ID.
                    If SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM.Success = True Then
                        .AcceptanceCustomerContactIDComboBox.Initialize(SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM.Data, Silos.Contact_SimpleList.Fields.CONTACTID, Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
                    Else
                        ' A failed contact load ends the refresh; the Finally still lifts event
                        ' suppression, but IsDirty is not reset.
                        Throw New ScreenDataException(SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM, False, False)
                    End If

                Else
                    .AcceptanceCustomerContactIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                If .JobID Is Nothing Then
                    If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Runs after the list is bound above, so the engineer's stored contact ID
                        ' is applied to the list for the current client; with no client the combo
                        ' was set ReadOnly and not bound in this pass.
                        .AcceptanceCustomerContactIDComboBox.SelectedValue = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.ACCEPTANCECUSTOMERCONTACTID, True)
                    End If
                End If


                Finally
                    ' Restores change events on every exit: normal completion, the abort Return,
                    ' or an exception.
                    Settings.WFSV.IsSuppressEvents = False
                End Try
                ' Reached only on normal completion; the abort Return and any exception skip it.
                IsDirty = False

            End With
        End Sub

        ''' <summary>
        ''' Records the two date pickers' current values as their initial values. It reads whatever
        ''' the pickers hold at call time, so calling it before RefreshControls would record blank
        ''' dates or those of the previous job.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields

                ' Only these two date pickers get a baseline here; no other control's initial
                ' value is set in this class.
                .JobDateDatePicker.InitialValue = .JobDateDatePicker.Value
                .ReportIssueDateDatePicker.InitialValue = .ReportIssueDateDatePicker.Value

            End With
        End Sub

        ''' <summary>
        ''' Loads the timesheet summary for the job and rebuilds the grid. Rows left over from a
        ''' failed TimesheetSummaryGrid_Save, held in ErrorData, are merged back by JobEngineerID so
        ''' the user sees their error text and can save again; ErrorData is then cleared so the
        ''' merge happens once. With no job the grid is disabled and nothing is fetched.
        ''' </summary>
        Public Sub Refresh_TimesheetSummaryGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' A failed fetch throws ScreenDataException out of this method; unlike the
                    ' tab-filter methods, nothing here catches it.
                    TimesheetSummaryGrid_DATA.CacheItem = APSV.DataLayer.TimesheetSummary.Get(.JobID)

                    If TimesheetSummaryGrid_DATA.CacheItem.Success = True Then

                        ' Runtime permission is enabled as soon as data arrives; the design
                        ' permission is set separately after the grid is refreshed, and
                        ' ApplyPermissionType at the end puts both into effect.
                        .TimesheetSummaryGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        ' The five status columns added below give every loaded row IsValid True,
                        ' IsDeleted, HasChanged and ErrorFlag False and an empty ErrorText, so a
                        ' fresh row starts valid and unchanged and the save methods can pick rows
                        ' by these flags.
                        Dim gridData As DataTable = TimesheetSummaryGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.TimesheetSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        ' ErrorData is only filled after a save failed; deleteErrorText is created
                        ' only in this branch and used only inside it.
                        If .TimesheetSummaryGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .TimesheetSummaryGrid.ErrorData.Rows
                                ' Each error row is matched to the freshly loaded rows by
                                ' JobEngineerID, with three outcomes: a match is overwritten with
                                ' the error row's values, no match adds a line to the missing
                                ' list, and a row with no key is inserted at the top.
                                Dim jobEngineerID As Integer? = errorRow.Field(Of Integer?)(Fields.TimesheetSummaryGrid_Columns.JobEngineerID.ColumnName)
                                If jobEngineerID IsNot Nothing Then
                                    ' The query is lazy, so Any and affectedRows(0) each enumerate
                                    ' it; when several loaded rows share the key, the first one is
                                    ' the one overwritten, and loaded rows with a null key never
                                    ' match.
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.TimesheetSummaryGrid_Columns.JobEngineerID.ColumnName) = jobEngineerID).
                                        Select(Function(row) row)

                                    ' Example: an error row with JobEngineerID 42 and error text
                                    ' "Save failed *Row in use" finds no loaded row 42, so the
                                    ' entry is the ID column name, ": 42", a line break, "*Row in
                                    ' use" and another line break. Text without an asterisk, or
                                    ' Nothing, leaves only the name and the ID.
                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.TimesheetSummaryGrid_Columns.JobEngineerID.ColumnName, jobEngineerID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        ' ErrorData was cloned from the grid's Data in the save
                                        ' method, so its columns match this table, status columns
                                        ' included; copying ItemArray carries over ErrorFlag,
                                        ' ErrorText and the HasChanged or IsDeleted flag, so the
                                        ' row is picked again by the next save.
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    ' A keyless error row has no loaded counterpart, so it is
                                    ' added as a new row at index 0, at the top of the grid.
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                ' One dialog lists every error row that could not be placed, the
                                ' entries joined by line breaks after a fixed explanation.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .TimesheetSummaryGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                ' Example: 3 error rows with 1 missing from the reload gives 3 >
                                ' 1, so the error button column is ReadOnly; if all 3 were
                                ' missing, 3 > 3 fails and it is Disabled. Keyless rows count as
                                ' shown because they were inserted.
                                Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' Marks the grid dirty so the restored rows are sent again by the next
                            ' save without further edits.
                            .TimesheetSummaryGrid.IsDirty = True

                        Else
                            ' With no errors to restore the error button column is disabled and
                            ' the grid starts clean.
                            Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .TimesheetSummaryGrid.IsDirty = False
                        End If

                        ' Cleared before binding so the same failures are not merged again on the
                        ' next refresh.
                        .TimesheetSummaryGrid.ErrorData = Nothing
                        ' The grid is bound to the table that now holds the loaded rows plus any
                        ' merged error rows.
                        .TimesheetSummaryGrid.RefreshGrid(gridData, Nothing)
                        .TimesheetSummaryGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        ' Same failure handling as the job fetch: the exception carries the cache
                        ' item and leaves the method before any grid state changes.
                        Throw New ScreenDataException(TimesheetSummaryGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' No job means no timesheet: the grid is disabled and its earlier data is not
                    ' cleared here.
                    .TimesheetSummaryGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                ' Runs on both paths so a Disabled set just above, or the Enabled set after loading,
                ' takes effect.
                .TimesheetSummaryGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Same load, merge and permission steps as the timesheet grid, for the PM service rows.
        ''' The rows are filtered by the PM section selected in
        ''' JobPmService_PMSectionIDFilterComboBox, and error rows are matched by PMActionID.
        ''' </summary>
        Public Sub Refresh_JobPmServiceGrid()
            With _cfg.Fields

                ' Runs even with no job, so the four action-type columns always have their lists;
                ' with a job the call below runs it a second time before the rows are fetched.
                RefreshGridCombos_JobPmServiceGrid()

                If .JobID IsNot Nothing Then


                    RefreshGridCombos_JobPmServiceGrid()

                    ' The middle argument is passed as Nothing, and the section filter's selection
                    ' is passed through as it is, Nothing included.
                    JobPmServiceGrid_DATA.CacheItem = APSV.DataLayer.JobPMService_Details.Get(.JobID, Nothing, .JobPmService_PMSectionIDFilterComboBox.SelectedValue)

                    If JobPmServiceGrid_DATA.CacheItem.Success = True Then

                        .JobPmServiceGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        ' The fetched table is extended with the same five status columns and
                        ' defaults as the timesheet grid before any merge.
                        Dim gridData As DataTable = JobPmServiceGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobPmServiceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobPmServiceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobPmServiceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        ' Error rows here come from JobPmServiceGrid_Save, which only sends
                        ' changed rows, so merged rows carry HasChanged True back into the grid.
                        If .JobPmServiceGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            ' Error rows are matched to loaded rows by PMActionID.
                            For Each errorRow As DataRow In .JobPmServiceGrid.ErrorData.Rows
                                Dim pmActionID As Integer? = errorRow.Field(Of Integer?)(Silos.JobPMService_Details.Fields.PMACTIONID)
                                ' A PM action row without a PMActionID is inserted at the top
                                ' rather than matched.
                                If pmActionID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Silos.JobPMService_Details.Fields.PMACTIONID) = pmActionID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' The label in each missing-row entry is the PMACTIONID
                                        ' field constant rather than a grid column name, unlike
                                        ' the other grids.
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Silos.JobPMService_Details.Fields.PMACTIONID, pmActionID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        ' The matched row takes every value of the error row, so
                                        ' the user's unsaved choices in the action-type columns
                                        ' reappear with the error text.
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .JobPmServiceGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.JobPmServiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.JobPmServiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' Dirty so that the next save sends the restored rows again.
                            .JobPmServiceGrid.IsDirty = True

                        Else
                            Fields.JobPmServiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .JobPmServiceGrid.IsDirty = False
                        End If

                        .JobPmServiceGrid.ErrorData = Nothing
                        .JobPmServiceGrid.RefreshGrid(gridData, Nothing)
                        .JobPmServiceGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(JobPmServiceGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    .JobPmServiceGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                ' Applies whichever design permission was set above, Enabled after a load or
                ' Disabled with no job.
                .JobPmServiceGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Checklist items for the job, with the same load, merge and permission steps as the
        ''' timesheet grid and error rows matched by JobChecklistID.
        ''' Refresh_JobCheckList_ItemsDemonstratedGrid fetches from the same JobCheckList.Get call
        ''' with the same JobID into its own cache item.
        ''' </summary>
        Public Sub Refresh_JobCheckList_ItemsCheckedGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Kept in this grid's own cache holder, separate from the items-demonstrated
                    ' grid's.
                    JobCheckList_ItemsCheckedGrid_DATA.CacheItem = APSV.DataLayer.JobCheckList.Get(.JobID)

                    If JobCheckList_ItemsCheckedGrid_DATA.CacheItem.Success = True Then

                        .JobCheckList_ItemsCheckedGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = JobCheckList_ItemsCheckedGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .JobCheckList_ItemsCheckedGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .JobCheckList_ItemsCheckedGrid.ErrorData.Rows
                                ' The key column is read by its grid column name; a null key sends
                                ' the row to the insert-at-top branch.
                                Dim jobChecklistID As Integer? = errorRow.Field(Of Integer?)(Fields.JobCheckList_ItemsCheckedGrid_Columns.JobChecklistID.ColumnName)
                                If jobChecklistID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.JobCheckList_ItemsCheckedGrid_Columns.JobChecklistID.ColumnName) = jobChecklistID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Example: a missing checklist row 7 with text "*Locked"
                                        ' gives the column name, ": 7", a line break, "*Locked"
                                        ' and a line break.
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.JobCheckList_ItemsCheckedGrid_Columns.JobChecklistID.ColumnName, jobChecklistID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .JobCheckList_ItemsCheckedGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' Dirty after a merge, so the restored checked flags are sent again by
                            ' JobCheckList_ItemsCheckedGrid_Save.
                            .JobCheckList_ItemsCheckedGrid.IsDirty = True

                        Else
                            Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .JobCheckList_ItemsCheckedGrid.IsDirty = False
                        End If

                        .JobCheckList_ItemsCheckedGrid.ErrorData = Nothing
                        .JobCheckList_ItemsCheckedGrid.RefreshGrid(gridData, Nothing)
                        .JobCheckList_ItemsCheckedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(JobCheckList_ItemsCheckedGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    .JobCheckList_ItemsCheckedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                ' Applies the permission set above on both paths, as in the other grids.
                .JobCheckList_ItemsCheckedGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Lathe installation details, fetched by MachineID and the lathe type ID set in
        ''' RefreshControls rather than by JobID; the JobID check only decides whether the grid is
        ''' loaded at all. Error rows are matched by MachineInstallationKeyID.
        ''' </summary>
        Public Sub Refresh_MachineInstallation_LatheGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Example: after a first pass MachineInstallationTypeID_Lathe is 1, so a job
                    ' on machine 5 asks for (5, 1); a null MachineID from the job row is passed
                    ' through unchanged.
                    MachineInstallation_LatheGrid_DATA.CacheItem = APSV.DataLayer.MachineInstallationDetails.Get(.MachineID, .MachineInstallationTypeID_Lathe)

                    If MachineInstallation_LatheGrid_DATA.CacheItem.Success = True Then

                        .MachineInstallation_LatheGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = MachineInstallation_LatheGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .MachineInstallation_LatheGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .MachineInstallation_LatheGrid.ErrorData.Rows
                                ' Key rows are matched by MachineInstallationKeyID, so within this
                                ' grid that key identifies one setting of the machine.
                                Dim machineInstallationKeyID As Integer? = errorRow.Field(Of Integer?)(Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationKeyID.ColumnName)
                                If machineInstallationKeyID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationKeyID.ColumnName) = machineInstallationKeyID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationKeyID.ColumnName, machineInstallationKeyID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        ' The matched row takes the error row's installation value
                                        ' and flags, so the failed edit is shown again in place.
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .MachineInstallation_LatheGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            .MachineInstallation_LatheGrid.IsDirty = True

                        Else
                            Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .MachineInstallation_LatheGrid.IsDirty = False
                        End If

                        .MachineInstallation_LatheGrid.ErrorData = Nothing
                        .MachineInstallation_LatheGrid.RefreshGrid(gridData, Nothing)
                        ' Design permission is enabled only after the grid has been bound to the
                        ' new table.
                        .MachineInstallation_LatheGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(MachineInstallation_LatheGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' Without a job the lathe grid is disabled even if a machine is known.
                    .MachineInstallation_LatheGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .MachineInstallation_LatheGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Same steps as the lathe grid but with the machining-centre type ID, 2 after a first
        ''' pass, so the two grids show different rows for one machine.
        ''' </summary>
        Public Sub Refresh_MachineInstallation_MachiningCentreGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Example: machine 5 with the type ID at 2 asks for (5, 2); both grids read
                    ' from MachineInstallationDetails but with different type IDs.
                    MachineInstallation_MachiningCentreGrid_DATA.CacheItem = APSV.DataLayer.MachineInstallationDetails.Get(.MachineID, .MachineInstallationTypeID_MachiningCentre)

                    If MachineInstallation_MachiningCentreGrid_DATA.CacheItem.Success = True Then

                        .MachineInstallation_MachiningCentreGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = MachineInstallation_MachiningCentreGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .MachineInstallation_MachiningCentreGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .MachineInstallation_MachiningCentreGrid.ErrorData.Rows
                                ' Error rows are matched by the same key column as the lathe grid,
                                ' within this grid's own table.
                                Dim machineInstallationKeyID As Integer? = errorRow.Field(Of Integer?)(Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationKeyID.ColumnName)
                                If machineInstallationKeyID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationKeyID.ColumnName) = machineInstallationKeyID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationKeyID.ColumnName, machineInstallationKeyID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .MachineInstallation_MachiningCentreGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            .MachineInstallation_MachiningCentreGrid.IsDirty = True

                        Else
                            Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .MachineInstallation_MachiningCentreGrid.IsDirty = False
                        End If

                        .MachineInstallation_MachiningCentreGrid.ErrorData = Nothing
                        .MachineInstallation_MachiningCentreGrid.RefreshGrid(gridData, Nothing)
                        ' Enabled after binding, as in the lathe grid.
                        .MachineInstallation_MachiningCentreGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(MachineInstallation_MachiningCentreGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' Disabled without a job, whatever MachineID holds.
                    .MachineInstallation_MachiningCentreGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .MachineInstallation_MachiningCentreGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Additional demo items for the job, loaded and merged like the timesheet grid, with error
        ''' rows matched by AdditionalDemoItemID. This grid also switches IsInsertable on or off by
        ''' whether failed rows are being shown.
        ''' </summary>
        Public Sub Refresh_AdditionalDemoItemGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Fetched by JobID alone; a failure throws before the grid is touched.
                    AdditionalDemoItemGrid_DATA.CacheItem = APSV.DataLayer.AdditionalDemoItem.Get(.JobID)

                    If AdditionalDemoItemGrid_DATA.CacheItem.Success = True Then

                        .AdditionalDemoItemGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = AdditionalDemoItemGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.AdditionalDemoItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .AdditionalDemoItemGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .AdditionalDemoItemGrid.ErrorData.Rows
                                ' Demo item rows added in the grid but never saved have no ID, so
                                ' after a failed save they come back through the insert-at-top
                                ' branch.
                                Dim additionalDemoItemID As Integer? = errorRow.Field(Of Integer?)(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID.ColumnName)
                                If additionalDemoItemID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID.ColumnName) = additionalDemoItemID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID.ColumnName, additionalDemoItemID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        ' The matched demo item takes the error row's name and
                                        ' flags.
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .AdditionalDemoItemGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' While failed rows are shown, adding new rows is turned off; the next
                            ' refresh that finds no ErrorData turns it back on.
                            .AdditionalDemoItemGrid.IsInsertable = False
                            .AdditionalDemoItemGrid.IsDirty = True

                        Else
                            Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            ' No errors to show, so new rows may be added again.
                            .AdditionalDemoItemGrid.IsInsertable = True
                            .AdditionalDemoItemGrid.IsDirty = False
                        End If

                        .AdditionalDemoItemGrid.ErrorData = Nothing
                        .AdditionalDemoItemGrid.RefreshGrid(gridData, Nothing)
                        .AdditionalDemoItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(AdditionalDemoItemGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' Disabled without a job; IsInsertable is left as it was.
                    .AdditionalDemoItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .AdditionalDemoItemGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Items demonstrated, loaded from the same checklist source as the items-checked grid and
        ''' matched by JobChecklistID; its save also deletes flagged rows, which the items-checked
        ''' save does not.
        ''' </summary>
        Public Sub Refresh_JobCheckList_ItemsDemonstratedGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Same call and JobID as the items-checked grid, stored in this grid's own
                    ' cache holder.
                    JobCheckList_ItemsDemonstratedGrid_DATA.CacheItem = APSV.DataLayer.JobCheckList.Get(.JobID)

                    If JobCheckList_ItemsDemonstratedGrid_DATA.CacheItem.Success = True Then

                        .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = JobCheckList_ItemsDemonstratedGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .JobCheckList_ItemsDemonstratedGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .JobCheckList_ItemsDemonstratedGrid.ErrorData.Rows
                                ' Key read by this grid's own column definition; a null key
                                ' inserts the error row at the top.
                                Dim jobChecklistID As Integer? = errorRow.Field(Of Integer?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID.ColumnName)
                                If jobChecklistID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID.ColumnName) = jobChecklistID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID.ColumnName, jobChecklistID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .JobCheckList_ItemsDemonstratedGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' Dirty after a merge, so both restored deletions and restored edits
                            ' are sent again by the next save.
                            .JobCheckList_ItemsDemonstratedGrid.IsDirty = True

                        Else
                            Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .JobCheckList_ItemsDemonstratedGrid.IsDirty = False
                        End If

                        .JobCheckList_ItemsDemonstratedGrid.ErrorData = Nothing
                        .JobCheckList_ItemsDemonstratedGrid.RefreshGrid(gridData, Nothing)
                        .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(JobCheckList_ItemsDemonstratedGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' No job, no checklist: the grid is disabled.
                    .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Operators on the job, matched by OperatorID on merge; like the demo item grid it blocks
        ''' inserts while failed rows are shown.
        ''' </summary>
        Public Sub Refresh_JobOperatorGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Fetched by JobID; a failure throws before any grid state changes.
                    JobOperatorGrid_DATA.CacheItem = APSV.DataLayer.JobOperator.Get(.JobID)

                    If JobOperatorGrid_DATA.CacheItem.Success = True Then

                        .JobOperatorGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = JobOperatorGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobOperatorGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobOperatorGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobOperatorGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .JobOperatorGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .JobOperatorGrid.ErrorData.Rows
                                ' Operators added but not yet saved have no OperatorID and come
                                ' back at the top of the grid.
                                Dim operatorID As Integer? = errorRow.Field(Of Integer?)(Fields.JobOperatorGrid_Columns.OperatorID.ColumnName)
                                If operatorID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.JobOperatorGrid_Columns.OperatorID.ColumnName) = operatorID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.JobOperatorGrid_Columns.OperatorID.ColumnName, operatorID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .JobOperatorGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.JobOperatorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.JobOperatorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            ' New operator rows cannot be added while failed rows are on display.
                            .JobOperatorGrid.IsInsertable = False
                            .JobOperatorGrid.IsDirty = True

                        Else
                            Fields.JobOperatorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            ' With nothing to restore, inserts are allowed and the grid starts
                            ' clean.
                            .JobOperatorGrid.IsInsertable = True
                            .JobOperatorGrid.IsDirty = False
                        End If

                        .JobOperatorGrid.ErrorData = Nothing
                        .JobOperatorGrid.RefreshGrid(gridData, Nothing)
                        .JobOperatorGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(JobOperatorGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' Disabled without a job; IsInsertable keeps its last value.
                    .JobOperatorGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .JobOperatorGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Machine issues fetched with both JobID and MachineID, matched by IssueID on merge, with
        ''' the same permission and dirty-flag steps as the timesheet grid.
        ''' </summary>
        Public Sub Refresh_MachineIssueGrid()
            With _cfg.Fields
                If .JobID IsNot Nothing Then

                    ' Both IDs come from RefreshControls: JobID from the spawn parameters or
                    ' Main_Save, MachineID from the job row.
                    MachineIssueGrid_DATA.CacheItem = APSV.DataLayer.MachineIssue.Get(.JobID, .MachineID)

                    If MachineIssueGrid_DATA.CacheItem.Success = True Then

                        .MachineIssueGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                        Dim gridData As DataTable = MachineIssueGrid_DATA.CacheItem.Data

                        ' ADD ROW STATUS COLUMNS TO THE GRID DATA
                        '-----------------------------------------------------------------------------------------------------------------------

                        ' ADD ISVALID ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineIssueGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' ADD ISDELETED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineIssueGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD HASCHANGED ROW STATUS FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineIssueGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR FLAGS TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineIssueGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' ADD ERROR TEXT TO GRID
                        gridData.Columns.Add(New DataColumn(Fields.MachineIssueGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF GRID IS IN ERROR STATE THEN MERGE THE ERROR ROWS INTO THE GRID DATA
                        ' ERROR ROWS WHOSE GRID ROW NO LONGER EXISTS HAVE BEEN UPDATED OR DELETED BY ANOTHER USER
                        Dim deleteErrorText As List(Of String)

                        If .MachineIssueGrid.ErrorData IsNot Nothing Then
                            deleteErrorText = New List(Of String)
                            For Each errorRow As DataRow In .MachineIssueGrid.ErrorData.Rows
                                ' Issue rows are matched by IssueID; a keyless row is inserted at
                                ' the top.
                                Dim issueID As Integer? = errorRow.Field(Of Integer?)(Fields.MachineIssueGrid_Columns.IssueID.ColumnName)
                                If issueID IsNot Nothing Then
                                    Dim affectedRows = gridData.
                                        AsEnumerable.
                                        Select(Function(row) DirectCast(row, DataRow)).
                                        Where(Function(row) row.Field(Of Integer?)(Fields.MachineIssueGrid_Columns.IssueID.ColumnName) = issueID).
                                        Select(Function(row) row)

                                    If affectedRows.Any() = False Then
                                        Dim msg As String = errorRow.Field(Of String)(Fields.MachineIssueGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        deleteErrorText.Add(String.Format("{0}: {1}{2}{3}", Fields.MachineIssueGrid_Columns.IssueID.ColumnName, issueID, vbCrLf, If(msg?.Contains("*"), msg.Substring(msg.IndexOf("*")) & vbCrLf, "")))
                                    Else
                                        gridData.Rows(gridData.Rows.IndexOf(affectedRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim dr As DataRow = gridData.NewRow()
                                    dr.ItemArray = errorRow.ItemArray
                                    gridData.Rows.InsertAt(dr, 0)
                                End If
                            Next

                            If deleteErrorText.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, deleteErrorText.ToArray), False)
                            End If

                            ' SHOW THE ERROR BUTTON ONLY IF SOME ERROR ROWS ARE DISPLAYED ON THE GRID

                            If .MachineIssueGrid.ErrorData.Rows.Count > deleteErrorText.Count Then
                                Fields.MachineIssueGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.MachineIssueGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            End If

                            .MachineIssueGrid.IsDirty = True

                        Else
                            Fields.MachineIssueGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                            .MachineIssueGrid.IsDirty = False
                        End If

                        .MachineIssueGrid.ErrorData = Nothing
                        .MachineIssueGrid.RefreshGrid(gridData, Nothing)
                        ' Enabled after binding, as in the other grids.
                        .MachineIssueGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

                    Else
                        Throw New ScreenDataException(MachineIssueGrid_DATA.CacheItem, False, False)
                    End If

                Else
                    ' Disabled without a job even if a machine ID is set.
                    .MachineIssueGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                End If

                .MachineIssueGrid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Fills the four action-type combo columns of the PM service grid. Each column makes its
        ''' own PMActionType.Get call and keeps the result in its own cache item; the first failure
        ''' throws and leaves the later columns with their previous lists.
        ''' </summary>
        Private Sub RefreshGridCombos_JobPmServiceGrid()
            With _cfg.Fields

                ' THESE FIELDS ARE AUTONOMOUSLY BOUND IN THE GRID - HOWEVER WE NEED TO EXPLICITLY DEFINE THEIR DATA SOURCES

                JobPmServiceGrid_DATA.CheckAdjustActionTypeID_CACHEITEM = APSV.DataLayer.PMActionType.Get
                If JobPmServiceGrid_DATA.CheckAdjustActionTypeID_CACHEITEM.Success = True Then
                    ' Only reached on success, so the null-conditional on the cache item never
                    ' finds Nothing here.
                    .JobPmServiceGrid.SetComboData(Fields.JobPmServiceGrid_Columns.CheckAdjustActionTypeID, JobPmServiceGrid_DATA.CheckAdjustActionTypeID_CACHEITEM?.Data)
                Else
                    Throw New ScreenDataException(JobPmServiceGrid_DATA.CheckAdjustActionTypeID_CACHEITEM, False, False)
                End If

                JobPmServiceGrid_DATA.CleanActionTypeID_CACHEITEM = APSV.DataLayer.PMActionType.Get
                If JobPmServiceGrid_DATA.CleanActionTypeID_CACHEITEM.Success = True Then
                    ' Same source as the check/adjust column, fetched again for the clean column.
                    .JobPmServiceGrid.SetComboData(Fields.JobPmServiceGrid_Columns.CleanActionTypeID, JobPmServiceGrid_DATA.CleanActionTypeID_CACHEITEM?.Data)
                Else
                    Throw New ScreenDataException(JobPmServiceGrid_DATA.CleanActionTypeID_CACHEITEM, False, False)
                End If

                JobPmServiceGrid_DATA.ReplaceActionTypeID_CACHEITEM = APSV.DataLayer.PMActionType.Get
                If JobPmServiceGrid_DATA.ReplaceActionTypeID_CACHEITEM.Success = True Then
                    ' The replace column gets its list from a separate fetch of the same action
                    ' types.
                    .JobPmServiceGrid.SetComboData(Fields.JobPmServiceGrid_Columns.ReplaceActionTypeID, JobPmServiceGrid_DATA.ReplaceActionTypeID_CACHEITEM?.Data)
                Else
                    Throw New ScreenDataException(JobPmServiceGrid_DATA.ReplaceActionTypeID_CACHEITEM, False, False)
                End If

                JobPmServiceGrid_DATA.FurtherActionTypeID_CACHEITEM = APSV.DataLayer.PMActionType.Get
                If JobPmServiceGrid_DATA.FurtherActionTypeID_CACHEITEM.Success = True Then
                    ' Last of the four; reached only when the three before it succeeded.
                    .JobPmServiceGrid.SetComboData(Fields.JobPmServiceGrid_Columns.FurtherActionTypeID, JobPmServiceGrid_DATA.FurtherActionTypeID_CACHEITEM?.Data)
                Else
                    Throw New ScreenDataException(JobPmServiceGrid_DATA.FurtherActionTypeID_CACHEITEM, False, False)
                End If


            End With
        End Sub

        ''' <summary>
        ''' Binds the PM section filter combo. Unlike the Refresh_ methods, errors are caught here
        ''' and turned into an abort: a ScreenDataException keeps its error type, message and
        ''' parameter text, anything else is reported as an unhandled screen exception, and then
        ''' MainForm.ScreenCriticalError is called.
        ''' </summary>
        Public Sub RefreshTabFilters_JobPmServiceTab()
            Try
                With _cfg.Fields
                    ' The section list is kept in TAB_JOBPMSERVICE_FILTER_DATA; its selected value
                    ' is what Refresh_JobPmServiceGrid passes as the section filter.
                    TAB_JOBPMSERVICE_FILTER_DATA.PMSectionID_CACHEITEM = APSV.DataLayer.PMSection.Get
                    If TAB_JOBPMSERVICE_FILTER_DATA.PMSectionID_CACHEITEM.Success = True Then
                        Settings.WFSV.IsSuppressEvents = True
                        .JobPmService_PMSectionIDFilterComboBox.Initialize(TAB_JOBPMSERVICE_FILTER_DATA.PMSectionID_CACHEITEM.Data, Silos.PMSection.Fields.PMSECTIONID, Silos.PMSection.Fields.PMSECTIONNAME)
                        ' Suppression is set only around Initialize so binding the list does not
                        ' fire the filter's change handling.
                        Settings.WFSV.IsSuppressEvents = False
                    Else : Throw New ScreenDataException(TAB_JOBPMSERVICE_FILTER_DATA.PMSectionID_CACHEITEM, False, False)
                    End If
                End With
            Catch ex As ScreenDataException
                ' The exception's own error type, message, parameter text and user message are
                ' passed to SetAbortAndClose, with Nothing in the third position.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is reported with the fixed ScreenUnhandledException type and
                ' the exception object, the second argument left out.
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose = True Then
                    ' The flag is checked on every exit, so an abort flag already set before this
                    ' call also triggers the critical-error report.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub RefreshTabFilters_ServiceTab()
            Try
                With _cfg.Fields
                    ' Lists the engineers on the current job by passing Nothing first and JobID
                    ' second; each entry's value is a JOBENGINEERID, which the engineer lookups in
                    ' RefreshControls and RefreshTabDataChildFilters_ServiceTab pass back to
                    ' JobEngineer.Get.
                    TAB_SERVICE_FILTER_DATA.JobEngineerID_CACHEITEM = APSV.DataLayer.JobEngineer.Get(Nothing, .JobID)
                    If TAB_SERVICE_FILTER_DATA.JobEngineerID_CACHEITEM.Success = True Then
                        Settings.WFSV.IsSuppressEvents = True
                        ' Value column JOBENGINEERID, display column ENGINEERUSERDISPLAYNAME, the
                        ' same name later shown in the acceptance engineer text box.
                        .Service_JobEngineerIDFilterComboBox.Initialize(TAB_SERVICE_FILTER_DATA.JobEngineerID_CACHEITEM.Data, Silos.JobEngineer.Fields.JOBENGINEERID, Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME)
                        Settings.WFSV.IsSuppressEvents = False
                    Else : Throw New ScreenDataException(TAB_SERVICE_FILTER_DATA.JobEngineerID_CACHEITEM, False, False)
                    End If
                End With
            Catch ex As ScreenDataException
                ' Same conversion to an abort as the PM section filter.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose = True Then
                    ' Critical-error report on any exit with the abort flag set.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the engineer section from the engineer selected in the service filter, whether
        ''' or not a job is loaded. Each field gets its own JobEngineer.Get call; with no selection
        ''' every field keeps its current value. Events are suppressed for the duration and restored
        ''' in the Finally.
        ''' </summary>
        Public Sub RefreshTabDataChildFilters_ServiceTab()
            With _cfg.Fields

                Settings.WFSV.IsSuppressEvents = True
                Try
                ' Every assignment below is guarded by the same selection check, so they all run
                ' or all skip together.
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .EngineerUID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.ENGINEERUID, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' EngineerUID and JobEngineerID set here are the keys Service_Save sends, so
                    ' they change together with the remarks and flags shown.
                    .JobEngineerID = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.JOBENGINEERID, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .AcceptanceEngineerTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .CustomerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.CUSTOMERREMARKS, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .EngineerRemarksTextBox.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of String)(Silos.JobEngineer.Fields.ENGINEERREMARKS, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .IsMachineFullyOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.JobEngineer.Fields.ISMACHINEFULLYOPERATIONAL, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .IsSafetyFunctionsOperationalCheckBox.IsChecked = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.JobEngineer.Fields.ISSAFETYFUNCTIONSOPERATIONAL, True)
                End If
                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The report date reloaded here does not update the picker's initial value;
                    ' only SetControlInitialValues does that.
                    .ReportIssueDateDatePicker.Value = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of DateTime?)(Silos.JobEngineer.Fields.REPORTISSUEDATE, True)
                End If

                ' COMBOBOX
                '===================================================================================================================================================

                If .Service_JobEngineerIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The value is a contact ID and is applied to the contact list bound by
                    ' RefreshControls for the job's client.
                    .AcceptanceCustomerContactIDComboBox.SelectedValue = APSV.DataLayer.JobEngineer.Get(.Service_JobEngineerIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Silos.JobEngineer.Fields.ACCEPTANCECUSTOMERCONTACTID, True)
                End If

                Finally
                    ' Restores change events even if a data-layer call above throws.
                    Settings.WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        Public Function JobPmServiceTabFilters_IsValid() As Boolean
            With _cfg.Fields
            End With

            ' Always returns True; the empty With block reads nothing.
            Return True

        End Function

        Public Function ServiceTabFilters_IsValid() As Boolean
            With _cfg.Fields
            End With

            ' Always returns True, like the PM service tab's filter check.
            Return True

        End Function

        ''' <summary>
        ''' The subtitle comes from the job row loaded by RefreshControls; after a first pass with
        ''' no job it is Nothing.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SubtitleText
        End Function

        ''' <summary>
        ''' Joins any collected messages one per line into a single dialog and returns True only
        ''' when there are none. Nothing is added to the list, so it returns True without a dialog.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields


                Dim validationMessages As List(Of String) = New List(Of String)

                If validationMessages.Count > 0 Then
                    Call MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
                End If

                Return validationMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Same shape as Main_PreSave for the machine section: True when the message list is empty,
        ''' which it always is.
        ''' </summary>
        Public Function Machine_PreSave() As Boolean
            With _cfg.Fields


                Dim validationMessages As List(Of String) = New List(Of String)

                If validationMessages.Count > 0 Then
                    Call MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
                End If

                Return validationMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Same shape again for the service section.
        ''' </summary>
        Public Function Service_PreSave() As Boolean
            With _cfg.Fields


                Dim validationMessages As List(Of String) = New List(Of String)

                If validationMessages.Count > 0 Then
                    Call MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
                End If

                Return validationMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Saves the job header from fields and controls in one Job.Save call. On success the
        ''' returned value becomes JobID, so a new job gains its ID and the next RefreshControls
        ''' loads it from the data layer.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Each .IsChecked.Value and .IsJobClosed.Value reads a nullable's value, which
                ' throws when it is empty; after a RefreshControls pass these hold either the
                ' loaded value or the first-pass False.
                Dim result As ProcResult = APSV.DataLayer.Job.Save(.ClientOrderNumberTextBox.Value, .COANoTextBox.Value, .GeneralComments, .IsRepairCheckBox.IsChecked.Value, .IsSoftwareUpgradeCheckBox.IsChecked.Value, .IsWarrantyCheckBox.IsChecked.Value, .JobDateDatePicker.Value, .JobID, .LadderTextBox.Value, .MachineID, .MainASoftwareTextBox.Value, .MainBSoftwareTextBox.Value, .NCControlUnitTextBox.Value, .NCModelTextBox.Value, .NCSerialNoTextBox.Value, .NotesTextBox.Value, .OEMNoTextBox.Value, .ClientID, .JobTypeID, .IsJobClosed.Value, .JobClosedByUID, .JobClosedDate)

                If result.Success Then

                    ' Example: saving a new job whose Save returns 1050 sets JobID to 1050;
                    ' Machine_Save makes the same call but does not take the ID.
                    .JobID = result.ReturnValue

                    ' Only a successful save clears the dirty flag; a failure leaves it as it was.
                    IsDirty = False

                Else
                    ' Only failures that are not validation failures are logged; every failure
                    ' shows its user message.
                    If result.IsNotValidation Then
                        Call MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                ' HasRowVersionValidation is copied above whether or not the save succeeded, so
                ' the caller can inspect it after either result.
                Return result.Success

            End With

        End Function

        ''' <summary>
        ''' Sends the same Job.Save arguments as Main_Save, so the machine text boxes and the header
        ''' fields are written together; it does not update JobID from the result.
        ''' </summary>
        Public Function Machine_Save() As Boolean
            With _cfg.Fields

                Dim result As ProcResult = APSV.DataLayer.Job.Save(.ClientOrderNumberTextBox.Value, .COANoTextBox.Value, .GeneralComments, .IsRepairCheckBox.IsChecked.Value, .IsSoftwareUpgradeCheckBox.IsChecked.Value, .IsWarrantyCheckBox.IsChecked.Value, .JobDateDatePicker.Value, .JobID, .LadderTextBox.Value, .MachineID, .MainASoftwareTextBox.Value, .MainBSoftwareTextBox.Value, .NCControlUnitTextBox.Value, .NCModelTextBox.Value, .NCSerialNoTextBox.Value, .NotesTextBox.Value, .OEMNoTextBox.Value, .ClientID, .JobTypeID, .IsJobClosed.Value, .JobClosedByUID, .JobClosedDate)

                If result.Success Then

                    ' Clears the dirty flag on success, as Main_Save does.
                    IsDirty = False

                Else
                    If result.IsNotValidation Then
                        Call MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied on success and failure alike, as in Main_Save.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function

        ''' <summary>
        ''' Saves the engineer section with JobEngineer.Save. The keys EngineerUID and JobEngineerID
        ''' come from the service filter selection, set in RefreshControls for a new job or in
        ''' RefreshTabDataChildFilters_ServiceTab, and both checkboxes must hold a value because
        ''' .Value is read.
        ''' </summary>
        Public Function Service_Save() As Boolean
            With _cfg.Fields

                Dim result As ProcResult = APSV.DataLayer.JobEngineer.Save(.AcceptanceCustomerContactIDComboBox.SelectedValue, .CustomerRemarksTextBox.Value, .EngineerRemarksTextBox.Value, .EngineerUID, .IsMachineFullyOperationalCheckBox.IsChecked.Value, .IsSafetyFunctionsOperationalCheckBox.IsChecked.Value, .JobEngineerID, .JobID, .ReportIssueDateDatePicker.Value)

                If result.Success Then

                    ' Success clears the class-wide dirty flag, which also covers the header.
                    IsDirty = False

                Else
                    If result.IsNotValidation Then
                        Call MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied on every result, as in the header saves.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function

        ''' <summary>
        ''' Sends deletions only: each row with IsDeleted True becomes one JobEngineer.Delete call
        ''' by its JOBENGINEERID, and changed rows are not saved by this method. Failures are kept
        ''' for Refresh_TimesheetSummaryGrid to merge back.
        ''' </summary>
        Public Function TimesheetSummaryGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .TimesheetSummaryGrid.IsDirty Then
                        ' Counts are reset only when the grid is dirty; otherwise IsSuccess
                        ' reports whatever they held before.
                        .TimesheetSummaryGrid.ResetCounts()
                        ' Rows whose IsDeleted is Nothing or False are skipped; loaded rows always
                        ' have a value because the refresh adds the column with default False.
                        For Each rowToDelete As DataRow In .TimesheetSummaryGrid.Data.AsEnumerable.Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(deletedRow) deletedRow)
                            Dim result As ProcResult = APSV.DataLayer.JobEngineer.Delete(rowToDelete.Field(Of Integer?)(Silos.TimesheetSummary.Fields.JOBENGINEERID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                ' The error text and flag are written on the grid row before it is
                                ' copied, so the copy in ErrorData carries them to the next
                                ' refresh, which reads ErrorText for the missing-row message.
                                rowToDelete.SetField(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToDelete.SetField(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .TimesheetSummaryGrid.ErrorData Is Nothing Then
                                    ' Clone copies the columns but no rows, so ErrorData is
                                    ' created once per save with the grid's layout and filled only
                                    ' by ImportRow.
                                    .TimesheetSummaryGrid.ErrorData = .TimesheetSummaryGrid.Data.Clone
                                End If
                                ' ImportRow adds a copy of the row with its values; the grid row
                                ' itself stays where it is.
                                .TimesheetSummaryGrid.ErrorData.ImportRow(rowToDelete)
                                .TimesheetSummaryGrid.ErrorCount += 1
                            Else
                                ' Successful deletes are only counted; the row stays in Data until
                                ' the next refresh reloads the grid.
                                .TimesheetSummaryGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' IsSuccess is read from the grid after the loop.
                    Return .TimesheetSummaryGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Sends each changed, non-deleted PM service row through PMAction_Update.Execute; there is
        ''' no delete step. Failures go into ErrorData in the same way as the timesheet grid.
        ''' </summary>
        Public Function JobPmServiceGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .JobPmServiceGrid.IsDirty Then
                        .JobPmServiceGrid.ResetCounts()
                        ' Example: HasChanged True with IsDeleted False is sent; HasChanged True
                        ' with IsDeleted True is skipped; HasChanged False is skipped whatever
                        ' IsDeleted holds.
                        For Each rowToSave As DataRow In .JobPmServiceGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.JobPmServiceGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.JobPmServiceGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' The three Is flags use GetValueOrDefault, so a null cell is sent as
                            ' False; the ID columns are passed as nullable integers.
                            Dim result As ProcResult = APSV.DataLayer.PMAction_Update.Execute(rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.CHECKADJUSTACTIONTYPEID), rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.CLEANACTIONTYPEID), rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.FURTHERACTIONTYPEID), rowToSave.Field(Of Boolean?)(Silos.JobPMService_Details.Fields.ISCHECKADJUST).GetValueOrDefault, rowToSave.Field(Of Boolean?)(Silos.JobPMService_Details.Fields.ISCLEAN).GetValueOrDefault, rowToSave.Field(Of Boolean?)(Silos.JobPMService_Details.Fields.ISREPLACE).GetValueOrDefault, rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.JOBID), rowToSave.Field(Of String)(Silos.JobPMService_Details.Fields.NOTES), rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.PMACTIONID), rowToSave.Field(Of Integer?)(Silos.JobPMService_Details.Fields.REPLACEACTIONTYPEID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobPmServiceGrid.ErrorData Is Nothing Then
                                    .JobPmServiceGrid.ErrorData = .JobPmServiceGrid.Data.Clone
                                End If
                                ' The failed row, with its error text, becomes a row of ErrorData,
                                ' which Refresh_JobPmServiceGrid matches back by PMActionID.
                                .JobPmServiceGrid.ErrorData.ImportRow(rowToSave)
                                .JobPmServiceGrid.ErrorCount += 1
                            Else
                                .JobPmServiceGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' The result reflects this save's counts when the grid was dirty.
                    Return .JobPmServiceGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Saves the checked flag of each changed checklist row by JobChecklistID; this grid has no
        ''' delete step.
        ''' </summary>
        Public Function JobCheckList_ItemsCheckedGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .JobCheckList_ItemsCheckedGrid.IsDirty Then
                        .JobCheckList_ItemsCheckedGrid.ResetCounts()
                        For Each rowToSave As DataRow In .JobCheckList_ItemsCheckedGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' A null ISCHECKED cell is sent as False.
                            Dim result As ProcResult = APSV.DataLayer.JobCheckList.Save(rowToSave.Field(Of Integer?)(Silos.JobCheckList.Fields.JOBCHECKLISTID), rowToSave.Field(Of Boolean?)(Silos.JobCheckList.Fields.ISCHECKED).GetValueOrDefault)
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobCheckList_ItemsCheckedGrid.ErrorData Is Nothing Then
                                    .JobCheckList_ItemsCheckedGrid.ErrorData = .JobCheckList_ItemsCheckedGrid.Data.Clone
                                End If
                                .JobCheckList_ItemsCheckedGrid.ErrorData.ImportRow(rowToSave)
                                ' Each failure adds one to ErrorCount and one row to ErrorData, so
                                ' the two stay equal within a save.
                                .JobCheckList_ItemsCheckedGrid.ErrorCount += 1
                            Else
                                .JobCheckList_ItemsCheckedGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    Return .JobCheckList_ItemsCheckedGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Saves each changed lathe row with MachineInstallation.Save; the installation type is not
        ''' passed, only the row's machine, installation, key and value columns.
        ''' </summary>
        Public Function MachineInstallation_LatheGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .MachineInstallation_LatheGrid.IsDirty Then
                        .MachineInstallation_LatheGrid.ResetCounts()
                        For Each rowToSave As DataRow In .MachineInstallation_LatheGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' MACHINEID comes from the row, not from Fields.MachineID.
                            Dim result As ProcResult = APSV.DataLayer.MachineInstallation.Save(rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEID), rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONID), rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID), rowToSave.Field(Of String)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONVALUE))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .MachineInstallation_LatheGrid.ErrorData Is Nothing Then
                                    .MachineInstallation_LatheGrid.ErrorData = .MachineInstallation_LatheGrid.Data.Clone
                                End If
                                .MachineInstallation_LatheGrid.ErrorData.ImportRow(rowToSave)
                                .MachineInstallation_LatheGrid.ErrorCount += 1
                            Else
                                .MachineInstallation_LatheGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    Return .MachineInstallation_LatheGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Same call as the lathe grid save, applied to the machining-centre rows.
        ''' </summary>
        Public Function MachineInstallation_MachiningCentreGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .MachineInstallation_MachiningCentreGrid.IsDirty Then
                        .MachineInstallation_MachiningCentreGrid.ResetCounts()
                        For Each rowToSave As DataRow In .MachineInstallation_MachiningCentreGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' Identical argument list to the lathe save; which type a row belongs
                            ' to is settled by the fetch that loaded it.
                            Dim result As ProcResult = APSV.DataLayer.MachineInstallation.Save(rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEID), rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONID), rowToSave.Field(Of Integer?)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID), rowToSave.Field(Of String)(Silos.MachineInstallationDetails.Fields.MACHINEINSTALLATIONVALUE))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .MachineInstallation_MachiningCentreGrid.ErrorData Is Nothing Then
                                    .MachineInstallation_MachiningCentreGrid.ErrorData = .MachineInstallation_MachiningCentreGrid.Data.Clone
                                End If
                                .MachineInstallation_MachiningCentreGrid.ErrorData.ImportRow(rowToSave)
                                .MachineInstallation_MachiningCentreGrid.ErrorCount += 1
                            Else
                                .MachineInstallation_MachiningCentreGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    Return .MachineInstallation_MachiningCentreGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Runs deletes first, then saves changed rows not marked deleted, both loops sharing the
        ''' grid's counts and ErrorData. Example: 2 deletes with 1 failing, then 3 saves all
        ''' succeeding, gives ErrorCount 1, SuccessCount 4 and one row in ErrorData.
        ''' </summary>
        Public Function AdditionalDemoItemGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .AdditionalDemoItemGrid.IsDirty Then
                        .AdditionalDemoItemGrid.ResetCounts()
                        For Each rowToDelete As DataRow In .AdditionalDemoItemGrid.Data.AsEnumerable.Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(deletedRow) deletedRow)
                            ' Deleted by ADDITIONALDEMOITEMID; a row added in the grid and then
                            ' marked deleted is sent with whatever ID it holds.
                            Dim result As ProcResult = APSV.DataLayer.AdditionalDemoItem.Delete(rowToDelete.Field(Of Integer?)(Silos.AdditionalDemoItem.Fields.ADDITIONALDEMOITEMID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToDelete.SetField(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToDelete.SetField(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .AdditionalDemoItemGrid.ErrorData Is Nothing Then
                                    .AdditionalDemoItemGrid.ErrorData = .AdditionalDemoItemGrid.Data.Clone
                                End If
                                .AdditionalDemoItemGrid.ErrorData.ImportRow(rowToDelete)
                                .AdditionalDemoItemGrid.ErrorCount += 1
                            Else
                                .AdditionalDemoItemGrid.SuccessCount += 1
                            End If
                        Next

                        ' Rows marked deleted are excluded here, so a row whose delete failed is
                        ' not also saved.
                        For Each rowToSave As DataRow In .AdditionalDemoItemGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.AdditionalDemoItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' Sends ID, name and the row's own JOBID column, not Fields.JobID.
                            Dim result As ProcResult = APSV.DataLayer.AdditionalDemoItem.Save(rowToSave.Field(Of Integer?)(Silos.AdditionalDemoItem.Fields.ADDITIONALDEMOITEMID), rowToSave.Field(Of String)(Silos.AdditionalDemoItem.Fields.ADDITIONALDEMOITEMNAME), rowToSave.Field(Of Integer?)(Silos.AdditionalDemoItem.Fields.JOBID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .AdditionalDemoItemGrid.ErrorData Is Nothing Then
                                    .AdditionalDemoItemGrid.ErrorData = .AdditionalDemoItemGrid.Data.Clone
                                End If
                                .AdditionalDemoItemGrid.ErrorData.ImportRow(rowToSave)
                                .AdditionalDemoItemGrid.ErrorCount += 1
                            Else
                                .AdditionalDemoItemGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' One result covers both loops.
                    Return .AdditionalDemoItemGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Deletes flagged checklist rows with JobCheckList.Delete, then saves the checked flag of
        ''' the other changed rows with the same Save call as the items-checked grid.
        ''' </summary>
        Public Function JobCheckList_ItemsDemonstratedGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .JobCheckList_ItemsDemonstratedGrid.IsDirty Then
                        .JobCheckList_ItemsDemonstratedGrid.ResetCounts()
                        For Each rowToDelete As DataRow In .JobCheckList_ItemsDemonstratedGrid.Data.AsEnumerable.Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(deletedRow) deletedRow)
                            ' Deleted by JOBCHECKLISTID, read as a nullable integer.
                            Dim result As ProcResult = APSV.DataLayer.JobCheckList.Delete(rowToDelete.Field(Of Integer?)(Silos.JobCheckList.Fields.JOBCHECKLISTID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToDelete.SetField(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToDelete.SetField(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobCheckList_ItemsDemonstratedGrid.ErrorData Is Nothing Then
                                    .JobCheckList_ItemsDemonstratedGrid.ErrorData = .JobCheckList_ItemsDemonstratedGrid.Data.Clone
                                End If
                                .JobCheckList_ItemsDemonstratedGrid.ErrorData.ImportRow(rowToDelete)
                                .JobCheckList_ItemsDemonstratedGrid.ErrorCount += 1
                            Else
                                .JobCheckList_ItemsDemonstratedGrid.SuccessCount += 1
                            End If
                        Next

                        ' Changed rows already handled as deletes are skipped by the IsDeleted
                        ' test.
                        For Each rowToSave As DataRow In .JobCheckList_ItemsDemonstratedGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            Dim result As ProcResult = APSV.DataLayer.JobCheckList.Save(rowToSave.Field(Of Integer?)(Silos.JobCheckList.Fields.JOBCHECKLISTID), rowToSave.Field(Of Boolean?)(Silos.JobCheckList.Fields.ISCHECKED).GetValueOrDefault)
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobCheckList_ItemsDemonstratedGrid.ErrorData Is Nothing Then
                                    .JobCheckList_ItemsDemonstratedGrid.ErrorData = .JobCheckList_ItemsDemonstratedGrid.Data.Clone
                                End If
                                .JobCheckList_ItemsDemonstratedGrid.ErrorData.ImportRow(rowToSave)
                                .JobCheckList_ItemsDemonstratedGrid.ErrorCount += 1
                            Else
                                .JobCheckList_ItemsDemonstratedGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' Reports the combined outcome of deletes and saves.
                    Return .JobCheckList_ItemsDemonstratedGrid.IsSuccess

                End With
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Deletes flagged operators by OPERATORID, then saves the changed ones with job, operator
        ''' ID and name; like the demo item grid, both loops feed one set of counts.
        ''' </summary>
        Public Function JobOperatorGrid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .JobOperatorGrid.IsDirty Then
                        .JobOperatorGrid.ResetCounts()
                        For Each rowToDelete As DataRow In .JobOperatorGrid.Data.AsEnumerable.Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(deletedRow) deletedRow)
                            ' Operators are deleted by ID alone, without the job ID.
                            Dim result As ProcResult = APSV.DataLayer.JobOperator.Delete(rowToDelete.Field(Of Integer?)(Silos.JobOperator.Fields.OPERATORID))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToDelete.SetField(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToDelete.SetField(Fields.JobOperatorGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobOperatorGrid.ErrorData Is Nothing Then
                                    .JobOperatorGrid.ErrorData = .JobOperatorGrid.Data.Clone
                                End If
                                .JobOperatorGrid.ErrorData.ImportRow(rowToDelete)
                                .JobOperatorGrid.ErrorCount += 1
                            Else
                                .JobOperatorGrid.SuccessCount += 1
                            End If
                        Next

                        For Each rowToSave As DataRow In .JobOperatorGrid.Data.AsEnumerable.Where(Function(changedRow) changedRow.Field(Of Boolean?)(Fields.JobOperatorGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(changedRow) changedRow)
                            ' Sends the row's own JOBID, its OPERATORID and OPERATORNAME columns.
                            Dim result As ProcResult = APSV.DataLayer.JobOperator.Save(rowToSave.Field(Of Integer?)(Silos.JobOperator.Fields.JOBID), rowToSave.Field(Of Integer?)(Silos.JobOperator.Fields.OPERATORID), rowToSave.Field(Of String)(Silos.JobOperator.Fields.OPERATORNAME))
                            If result.Success = False Then
                                If result.IsNotValidation Then
                                    Call MainForm.LogScreenProcResultError(result)
                                End If
                                rowToSave.SetField(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                rowToSave.SetField(Fields.JobOperatorGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .JobOperatorGrid.ErrorData Is Nothing Then
                                    .JobOperatorGrid.ErrorData = .JobOperatorGrid.Data.Clone
                                End If
                                .JobOperatorGrid.ErrorData.ImportRow(rowToSave)
                                .JobOperatorGrid.ErrorCount += 1
                            Else
                                .JobOperatorGrid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' IsSuccess covers both the delete and the save loop of this call.
                    Return .JobOperatorGrid.IsSuccess

                End With
            Finally
            End Try
        End Function
    End Class

End Namespace
