' Moves issue action data between the data layer and the editor's fields. RefreshControls, called
' from Configuration.Refresh, blanks the fields on first load and loads the action row through
' LoadScreenData. It then fills each field from that row or, for a new action, from the spawn
' parameters and the parent issue, and binds the job and engineer lists. Main_Save and Delete send
' the field values back through the data layer and show failures in a message box.
Option Strict On
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures


Namespace IssueAction.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean
		Public Sub New(ByVal configuration As Configuration)
			Me.IsDirty = False

			_cfg = configuration
			Me.IsDirty = False

		End Sub


#Region "Load Screen Data, Setup DTA's (DataTables), Handling dependancies "

			''' <summary>
			''' for setting up datatables operations (call to procedures to load the data from db - their results)
			''' </summary>
			Private Sub LoadScreenData()
				With _cfg.Fields
					' A missing ActionID means a new action, so no row is fetched and CacheItem is
					' cleared. An existing ID must return exactly one row, or a
					' ScreenDataException is thrown for Configuration to turn into
					' abort-and-close.
					If .ActionID.HasValue Then
						Dim ci As CacheItem = APSV.DataLayer.IssueAction.Get(.ActionID)
						If Not ci.Success Then
							Throw New MIRELIA.Common.Structures.ScreenDataException(ci, False, False)
						End If
						If Not ci.IsSingleRow() Then
							Throw New MIRELIA.Common.Structures.ScreenDataException(ci, True, False)
						End If
						SCREENDATA.CacheItem = ci
					Else
						SCREENDATA.CacheItem = Nothing
					End If
				End With
			End Sub

			Public Sub RefreshControls()

				With _cfg.Fields

					WFSV.IsSuppressEvents = True
					Try


					' On first load only, every field is blanked and ActionID is taken from
					' SpawnParameters. Later refreshes keep the current ActionID, such as the one
					' set by Main_Save.
					If Not Me._cfg.IsInitialised Then
						.ActionID = Nothing
						.IssueID = Nothing
						.IsComplete = False

						.ActionDetailsTextBox.Value = Nothing
						.Close_IssueCheckBox.IsChecked = False

						.ClientID = Nothing
						.MachineID = Nothing

						.JobIDComboBox.SelectedValue = Nothing
						.AddedByUIDComboBox.SelectedValue = Nothing


						.ActionID = Me._cfg.SpawnParameters.ActionID
					End If
					'In SpawnParameters, you can pass a primary key such as ID, Code etc

					Me.LoadScreenData()

					' Stops filling controls if the screen is already flagged to abort.
					If Me._cfg.IsAbortAndClose Then
						WFSV.IsSuppressEvents = False
						Return
					End If

					'setting of controls after loading of data procedures - setting up datatables

					If .ActionID IsNot Nothing Then
						.IssueID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.IssueAction.Fields.ISSUEID, True)
					End If
					' For a new action, IssueID comes from SpawnParameters only on first load; a
					' reload keeps the existing value.
					If .ActionID Is Nothing Then
						If Not Me._cfg.IsInitialised Then
							.IssueID = Me._cfg.SpawnParameters.IssueID
						End If
					End If
					If .ActionID IsNot Nothing Then
						If Not Me._cfg.IsInitialised Then
							.IsComplete = False
						End If
					End If
					If .ActionID Is Nothing Then
						If Not Me._cfg.IsInitialised Then
							.IsComplete = False
						End If
					End If

					If .ActionID IsNot Nothing Then
						.ActionDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.IssueAction.Fields.ACTIONDETAILS, True)
					End If

					If .ActionID IsNot Nothing Then
						If Not Me._cfg.IsInitialised Then
							.Close_IssueCheckBox.IsChecked = False
						End If
					End If
					If .ActionID Is Nothing Then
						If Not Me._cfg.IsInitialised Then
							.Close_IssueCheckBox.IsChecked = False
						End If
					End If

					If .ActionID IsNot Nothing Then
						.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.IssueAction.Fields.CLIENTID, True)
					End If
					' A new action has no row of its own, so client and machine are read from the
					' parent issue; if IssueID is also Nothing, both stay Nothing.
					If .ActionID Is Nothing Then
						If .IssueID IsNot Nothing Then
							.ClientID = APSV.DataLayer.Issue.Get(.IssueID).GetSingleValue(Of Integer?)(Silos.Issue.Fields.CLIENTID, True)
						End If
					End If

					If .ActionID IsNot Nothing Then
						.MachineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.IssueAction.Fields.MACHINEID, True)
					End If
					If .ActionID Is Nothing Then
						If .IssueID IsNot Nothing Then
							.MachineID = APSV.DataLayer.Issue.Get(.IssueID).GetSingleValue(Of Integer?)(Silos.Issue.Fields.MACHINEID, True)
						End If
					End If

					.JobIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					' The job list is filtered by the client and machine resolved above, so those
					' must be set first.
					SCREENDATA.JobIDComboBox_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(.ClientID, True, .MachineID)
					If Not SCREENDATA.JobIDComboBox_CACHEITEM.Success Then
						Throw New MIRELIA.Common.Structures.ScreenDataException(SCREENDATA.JobIDComboBox_CACHEITEM, False, False)
					End If
					.JobIDComboBox.Initialize(SCREENDATA.JobIDComboBox_CACHEITEM.Data, Silos.Job_SimpleList.Fields.JOBID, Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
					If .ActionID IsNot Nothing Then
						.JobIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.IssueAction.Fields.JOBID, True)
					End If

					' The engineer list depends on the chosen job: with no job it is made
					' read-only and not reloaded, otherwise it is loaded with the engineers for
					' that job.
					If (.JobIDComboBox.SelectedValue Is Nothing) Then
						.AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					Else
						.AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						SCREENDATA.AddedByUIDComboBox_CACHEITEM = APSV.DataLayer.JobEngineer_List.Get(CType(.JobIDComboBox.SelectedValue, Integer?))
						If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then
							Throw New MIRELIA.Common.Structures.ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM, False, False)
						End If
						.AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data, Silos.JobEngineer_List.Fields.ENGINEERUID, Silos.JobEngineer_List.Fields.ENGINEERUSERDISPLAYNAME)
					End If
					If .ActionID IsNot Nothing Then
						.AddedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.IssueAction.Fields.ADDEDBYUID, True)
					End If

					Finally
						' Re-enables events even when a lookup throws. The exception still reaches
						' Configuration.Refresh, and IsDirty below is then left unchanged.
						WFSV.IsSuppressEvents = False
					End Try

					Me.IsDirty = False

				End With
			End Sub

		Public Sub SetControlInitialValues()

		End Sub

#End Region

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim result As New List(Of String)

				' Any messages added to result are shown together, one per line, and make the
				' method return False; an empty list returns True.
				If result.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, result), False)
				End If
				Return (result.Count = 0)
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim result As ProcResult = APSV.DataLayer.IssueAction.Save(CType(.ActionDetailsTextBox.Value, String), .ActionID, CType(.AddedByUIDComboBox.SelectedValue, Integer?), .IssueID, CType(.JobIDComboBox.SelectedValue, Integer?))


				If result.Success Then
					' The returned key becomes ActionID, so later refreshes reload this row and a
					' further save passes the same ID.
					.ActionID = result.ReturnValue
					Me.IsDirty = False
				Else
					' Only non-validation failures are logged, but the user message is shown for
					' every failure.
					If (result.IsNotValidation) Then
						MainForm.LogScreenProcResultError(result)
					End If
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success
			End With
		End Function

		''' <summary>
		''' Deletes the row for the current ActionID. On failure it logs and shows messages the same
		''' way as Main_Save and returns False, and IsDirty is left untouched.
		''' </summary>
		Public Function Delete() As Boolean
			Dim result As ProcResult = APSV.DataLayer.IssueAction.Delete(_cfg.Fields.ActionID)
			If result.Success Then
				Return True
			Else
				If (result.IsNotValidation) Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				Return False
			End If
		End Function


	End Class

	End Namespace
