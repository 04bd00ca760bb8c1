' Moves data between the data layer and Fields: RefreshControls loads the machine and the target
' client's name, and Main_Save runs the transfer procedure. It owns IsDirty, which BusinessLogic
' sets on edits and this class clears after a reload or a successful save. Data-layer failures
' become ScreenDataException for the caller's abort handling.
Imports CloudStreet.WinForms.Helpers

Namespace Machine.Editor
Public Class DataBinder

#Region "Private State and Initialisation"

	Public Property IsDirty As Boolean = False

	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
		IsDirty = False
	End Sub

#End Region

#Region "Control Population"

	''' <summary>
	''' This throws with isNoRowError False when the query fails and True when the result is not
	''' exactly one row. Without a MachineID the cached item is cleared.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields

			If .MachineID.HasValue Then
				Dim queueInfo As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.Machine.Get(.MachineID)

				If Not queueInfo.Success Then
					Throw New Structures.ScreenDataException(queueInfo, isNoRowError:=False)
				End If

				If Not queueInfo.IsSingleRow Then
					Throw New Structures.ScreenDataException(queueInfo, isNoRowError:=True)
				End If

				SCREENDATA.CacheItem = queueInfo
			Else
				SCREENDATA.CacheItem = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Only the first load (IsInitialised False) clears the fields and takes MachineID from
	''' SpawnParameters; later reloads keep the chosen ToClientID. The Finally lifts event
	''' suppression even when loading throws, but IsDirty is cleared only on normal completion.
	''' </summary>
	Public Sub RefreshControls()

		With _cfg.Fields

			Settings.WFSV.IsSuppressEvents = True
			Try

			If Not _cfg.IsInitialised Then
				.MachineFullName = Nothing
				.MachineID = Nothing
				.ToMachineID = Nothing
				.ToClientID = Nothing

				.MachineID = _cfg.SpawnParameters.MachineID
			End If

			LoadScreenData()

			If _cfg.IsAbortAndClose Then
				Settings.WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .MachineID.HasValue Then
				.MachineFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Machine.Fields.MACHINEFULLNAME, True)
			End If

			ToClientIDSelector_SetDisplayValue()

			Finally
				Settings.WFSV.IsSuppressEvents = False
			End Try

			IsDirty = False

		End With

	End Sub

	Public Sub SetControlInitialValues()

	End Sub

#End Region

#Region "Control Field Specific"

	''' <summary>
	''' This looks up the client name by ID; with no ID, or with no rows returned, the selector is
	''' left blank.
	''' </summary>
	Public Sub ToClientIDSelector_SetDisplayValue()
		With _cfg.Fields
			If .ToClientID.HasValue Then
				Dim clientResult As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.Client_Search.Get(Nothing, .ToClientID)
				If Not clientResult.Success Then Throw New Structures.ScreenDataException(clientResult, isNoRowError:=False)
				Dim dtClient As DataTable = clientResult.Data

				If Common.Helpers.GeneralHelpers.IsNotEmpty(dtClient) Then
					.ToClientIDSelector.Value = dtClient.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
				Else
					.ToClientIDSelector.Value = Nothing
				End If
			Else
				.ToClientIDSelector.Value = Nothing
			End If
		End With

	End Sub

#End Region

#Region "Other Change Flow"

	Public Function GetScreenSubTitle() As String
		Return _cfg.Fields.MachineFullName
	End Function

#End Region

#Region "Validation"

	Public Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim validationErrors As New List(Of String)

			' Display Validation and Exit Function
			If validationErrors.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))
			End If

			Return validationErrors.Count = 0
		End With

	End Function

#End Region

#Region "Insert and Update Functionality"

	''' <summary>
	''' On success, the returned value replaces MachineID and the screen becomes clean, so a later
	''' refresh loads that machine. On failure, non-validation errors are logged and the message is
	''' shown, and the row-version flag is recorded either way.
	''' </summary>
	Public Function Main_Save() As Boolean

		With _cfg.Fields
			Dim dbResult As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.Machine_Transfer.Execute(.MachineID, .ToClientID, .ToMachineID)

			If dbResult.Success Then
				.MachineID = dbResult.ReturnValue
				IsDirty = False
			Else
				If dbResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(dbResult)
				End If
				MessageBoxHelper.ShowOK(dbResult.UserErrorMessage())
			End If

			_cfg.HasRowVersionValidation = dbResult.HasRowVersionValidation
			Main_Save = dbResult.Success

		End With

	End Function

#End Region

End Class
End Namespace
