' Binds one job record between a job editor screen's controls and the data layer, using the
' Fields, flags, spawn parameters and custom methods of the configuration passed to the
' constructor. RefreshControls fills the fields from cached job values when a JobID exists.
' Otherwise it clears them and seeds them from spawn parameters. It then loads the job-type and
' machine lookup lists and runs dependency updates, with screen events suppressed throughout.
' Main_PreSave gates Main_Save, which sends the fields to the data layer and, on success, stores
' the returned JobID and clears IsDirty.
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Main.Screens.Job.Editor.SCREENDATA
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports MIRELIA.Common
Imports MIRELIA.Common.Structures

Namespace Job.Editor
Public Class DataBinder

#Region " Declarations "

	''' <summary>
	''' Shared screen state that every method reads and writes; the same Fields object is filled by
	''' RefreshControls and read back by Main_Save.
	''' </summary>
	Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "

	''' <summary>
	''' Only set to False in this class, after a completed refresh or a successful save.
	''' </summary>
	Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

	Public Sub New(configuration As Configuration)

		_cfg = configuration
		IsDirty = False

	End Sub

#End Region

#Region " Methods "

#Region " Load Dropdown Data "

	''' <summary>
	''' Runs inside RefreshControls before IsAbortAndClose is tested, so anything loaded here
	''' happens before the abort check.
	''' </summary>
	Private Sub LoadScreenData()

		' ** Placeholder for additional form data loading **

	End Sub

#End Region

#Region " Refresh Controls "

	''' <summary>
	''' Existing jobs (JobID has a value) take each field from the cache; new jobs keep blanks or
	''' spawn-parameter defaults. Lookup load failures throw ScreenDataException out of the method
	''' after events are restored.
	''' </summary>
	Public Sub RefreshControls()

		With _cfg.Fields

			' Suppressing events stops each assignment below from firing change handlers; the
			' Finally block turns this off again on every exit path.
			WFSV.IsSuppressEvents = True
			Try

			' -- Clear all controls if initialising the form --
			If (_cfg.IsInitialised = False) Then
				' Only on the first pass (not yet initialised) are controls wiped; later refreshes
				' of a new job keep what the user entered.
				.ClientOrderNumber = Nothing
				.COANo = Nothing
				.GeneralComments = Nothing
				.IsComplete = False
				.IsJobClosed = False
				.IsRepair = False
				.IsSoftwareUpgrade = False
				.IsWarranty = False
				.JobClosedByUID = Nothing
				.JobClosedDate = Nothing
				.JobID = Nothing
				.Ladder = Nothing
				.MainASoftware = Nothing
				.MainBSoftware = Nothing
				.NCControlUnit = Nothing
				.NCModel = Nothing
				.NCSerialNo = Nothing
				.Notes = Nothing
				.OEMNo = Nothing
				.WarrantyEndDate = Nothing
				.WarrantyStartDate = Nothing
			    .ClientID = Nothing
				.JobDateDatePicker.Value = Nothing
				.JobTypeIDComboBox.SelectedValue = Nothing
				.MachineIDComboBox.SelectedValue = Nothing
			End If

			LoadScreenData()

			' --- Abort & Close screen if ProcResult has a message ---
			If _cfg.IsAbortAndClose Then
				' Exit Sub skips the IsDirty reset after the Try block.
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' ---- Set control values ----
			If .JobID.HasValue Then .ClientOrderNumber = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.CLIENTORDERNUMBER, True)
			If .JobID.HasValue Then .COANo = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.COANO, True)
			If .JobID.HasValue Then .GeneralComments = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.GENERALCOMMENTS, True)
			If .JobID.HasValue Then .IsComplete = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Job.Fields.ISCOMPLETE, True)
			' Each flag pair gives an existing job its stored value and a new, not-yet-initialised
			' job False; an initialised new job keeps the control's current value.
			If Not .JobID.HasValue AndAlso Not _cfg.IsInitialised Then .IsComplete = False
			If .JobID.HasValue Then .IsJobClosed = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Job.Fields.ISJOBCLOSED, True)
			If Not .JobID.HasValue AndAlso Not _cfg.IsInitialised Then .IsJobClosed = False
			If .JobID.HasValue Then .IsRepair = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Job.Fields.ISREPAIR, True)
			If Not .JobID.HasValue AndAlso Not _cfg.IsInitialised Then .IsRepair = False
			If .JobID.HasValue Then .IsSoftwareUpgrade = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Job.Fields.ISSOFTWAREUPGRADE, True)
			If Not .JobID.HasValue AndAlso Not _cfg.IsInitialised Then .IsSoftwareUpgrade = False
			If .JobID.HasValue Then .IsWarranty = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Job.Fields.ISWARRANTY, True)
			If Not .JobID.HasValue AndAlso Not _cfg.IsInitialised Then .IsWarranty = False
			If .JobID.HasValue Then .JobClosedByUID = CacheItem.GetSingleValue(Of System.Int32?)(Common.DAL.Silos.Job.Fields.JOBCLOSEDBYUID, True)
			If .JobID.HasValue Then .JobClosedDate = CacheItem.GetSingleValue(Of System.DateTime?)(Common.DAL.Silos.Job.Fields.JOBCLOSEDDATE, True)
			If .JobID.HasValue Then .Ladder = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.LADDER, True)
			If .JobID.HasValue Then .MainASoftware = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.MAINASOFTWARE, True)
			If .JobID.HasValue Then .MainBSoftware = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.MAINBSOFTWARE, True)
			If .JobID.HasValue Then .NCControlUnit = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.NCCONTROLUNIT, True)
			If .JobID.HasValue Then .NCModel = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.NCMODEL, True)
			If .JobID.HasValue Then .NCSerialNo = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.NCSERIALNO, True)
			If .JobID.HasValue Then .Notes = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.NOTES, True)
			If .JobID.HasValue Then .OEMNo = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Job.Fields.OEMNO, True)
			If .JobID.HasValue Then .WarrantyEndDate = CacheItem.GetSingleValue(Of System.DateTime?)(Common.DAL.Silos.Job.Fields.WARRANTYENDDATE, True)
			If .JobID.HasValue Then .WarrantyStartDate = CacheItem.GetSingleValue(Of System.DateTime?)(Common.DAL.Silos.Job.Fields.WARRANTYSTARTDATE, True)
		  If .JobID.HasValue Then .ClientID = CacheItem.GetSingleValue(Of System.Int32?)(Common.DAL.Silos.Job.Fields.CLIENTID, True)
                ' A new job takes its client from the spawn parameters only on the first pass.
                If (Not .JobID.HasValue AndAlso Not _cfg.IsInitialised) Then
                .ClientID = _cfg.SpawnParameters.ClientID
            End If
                ' Must follow the ClientID assignment, since the selector's text is looked up from
                ' that ID.
                ClientIDSelector_SetDisplayValue()
                
			' ---- DatePicker JobDate: Set Field Dependencies (OnChange) ----
			If .JobID.HasValue Then .JobDateDatePicker.Value = CacheItem.GetSingleValue(Of System.DateTime?)(Common.DAL.Silos.Job.Fields.JOBDATE, True)
			' With events suppressed, the date picker's change logic does not run on its own, so
			' for a new job it is invoked here explicitly; a returned message is shown but the
			' refresh continues.
			If (Not .JobID.HasValue) AndAlso .JobDateDatePicker.Value.HasValue Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateDependantFields(.JobDateDatePicker)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If

            ' ---- ComboBox JobTypeID: Initialize & Set Value ----
            SCREENDATA.JobTypeIDComboBox_CACHEITEM = APSV.DataLayer.JobType.Get
			' A failed lookup load throws and ends the fill.
			If Not SCREENDATA.JobTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.JobTypeIDComboBox_CACHEITEM)
			' The list is rebuilt on every refresh, using JOBTYPEID as the value and JOBTYPENAME
			' as the display column.
			.JobTypeIDComboBox.Initialize(SCREENDATA.JobTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.JobType.Fields.JOBTYPEID, Common.DAL.Silos.JobType.Fields.JOBTYPENAME)
			If .JobID.HasValue Then .JobTypeIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of System.Int32?)(Common.DAL.Silos.Job.Fields.JOBTYPEID, True)
			If (Not .JobID.HasValue AndAlso Not _cfg.IsInitialised) Then
				.JobTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.JobTypeID
			End If

			' ---- ComboBox MachineID: Initialize & Set Value ----
			If .ClientID.HasValue Then
				.MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
				SCREENDATA.MachineIDComboBox_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, True)
				If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM)
				.MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
			Else
				.MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
			End If
			If .JobID.HasValue Then .MachineIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of System.Int32?)(Common.DAL.Silos.Job.Fields.MACHINEID, True)
			If (Not .JobID.HasValue AndAlso Not _cfg.IsInitialised) Then
				.MachineIDComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
			End If

			' ---- ComboBox MachineIDComboBox: Set Dependencies ----
			If (Not .JobID.HasValue AndAlso .MachineIDComboBox.SelectedValue.HasValue) Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateDependantFields(.MachineIDComboBox)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If

			Finally
				WFSV.IsSuppressEvents = False
			End Try
			' Values loaded by the refresh are not counted as user edits.
			IsDirty = False

		End With

	End Sub

#End Region

#Region " Set InitialValue for DateTimePickers "

	''' <summary>
	''' Copies the picker's current value into InitialValue, so the baseline is whatever the picker
	''' holds when this is called.
	''' </summary>
	Public Sub SetControlInitialValues()

		With _cfg.Fields

			' ---- JobDateDatePicker: Set InitialValue ----
			.JobDateDatePicker.InitialValue = .JobDateDatePicker.Value

		End With
	End Sub

#End Region

#Region " ClientIDSelector_SetDisplayValue "

	''' <summary>
	''' Looks up the client by ID and shows its name; when there is no ID or no matching row, the
	''' selector is cleared, and a failed lookup throws ScreenDataException.
	''' </summary>
	Public Sub ClientIDSelector_SetDisplayValue()

		With _cfg.Fields

			' ----If the field has a value set, get the *display value* from the back-end and set the selector's display value ----
			If (.ClientID IsNot Nothing) Then
				Dim retVal = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
				If Not retVal.Success Then Throw New ScreenDataException(retVal)
				If (GeneralHelpers.IsNotEmpty(retVal.Data)) Then
					' Only the first returned row is used, for example the name of row 0 when the
					' search returns several rows.
					.ClientIDSelector.Value = retVal.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
				Else
					.ClientIDSelector.Value = Nothing
				End If
			Else
				.ClientIDSelector.Value = Nothing
			End If

		End With
	End Sub

#End Region

#Region " Pre Save Validation "

	''' <summary>
	''' Returns True only when the error list is empty; otherwise all messages are joined one per
	''' line into a single box.
	''' </summary>
	Public Function Main_PreSave() As Boolean

		With _cfg.Fields


			Dim validationErrors As New List(Of String)


			' ---- Show Message if appropriate ----
			If validationErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors))

			Return (validationErrors.Count = 0)

		End With
	End Function

#End Region

#Region " Save "

	Public Function Main_Save() As Boolean

		With _cfg.Fields

			' IsRepair, IsSoftwareUpgrade, IsWarranty and IsJobClosed are passed with .Value, so
			' each must hold a value by this point.
			Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.Job.Save(.ClientOrderNumber, .COANo, .GeneralComments, .IsRepair.Value, .IsSoftwareUpgrade.Value, .IsWarranty.Value, .JobDateDatePicker.Value, .JobID, .Ladder, .MachineIDComboBox.SelectedValue, .MainASoftware, .MainBSoftware, .NCControlUnit, .NCModel, .NCSerialNo, .Notes, .OEMNo, .ClientID, .JobTypeIDComboBox.SelectedValue, .IsJobClosed.Value, .JobClosedByUID, .JobClosedDate)
			If procResult.Success Then
				' Storing the returned ID means the next refresh treats the record as existing and
				' loads it from the cache.
				.JobID = procResult.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged, but every failure shows the user its
				' message.
				If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If

			' Set after both success and failure, so it always reflects the latest save attempt.
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

			Return procResult.Success

		End With
	End Function

#End Region

#End Region

End Class
End Namespace
