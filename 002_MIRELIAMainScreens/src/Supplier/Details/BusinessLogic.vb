' Reacts to user actions on the supplier details screen and keeps control permissions in step with
' the dirty flag held by the data binder. Text and address edits set DataBinder.IsDirty and call
' Main_RefreshControlPermissions. That method recomputes Save and Cancel on every call but
' switches the main form, menus, other tabs, Delete and Add Supplier only when the modal state
' changes. RefreshState applies the add-or-edit permissions derived from SupplierID. Save, cancel
' and delete hand their work to the data binder and end with a configuration Refresh or a screen
' close. Several handlers record errors through SetAbortAndClose and escalate in Finally once an
' abort is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Codegen
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Layout.Tabs

Imports CloudStreet.WinForms.Layout.Screens
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers
Imports APSV = MIRELIA.Common.Helpers.APSV
Imports Silos = MIRELIA.Common.DAL.Silos


Namespace Supplier.Details

	''' <summary>
	''' Event logic for the supplier details screen. Edits mark the screen dirty, which locks other
	''' windows until save or cancel, and grids are loaded per tab.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Owning screen configuration; every handler reaches Fields, DataBinder, Refresh and the
		''' abort state through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		
		Public Sub New(ByVal config As Configuration)	
			_cfg = config
		End Sub

#Region "Fields and properties"

		''' <summary>
		''' Assigned only by RefreshState from GetState. Until RefreshState first runs it holds the
		''' default State, with Add and Edit both False.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

#End Region

#Region "General"

		''' <summary>
		''' Any tab switch re-runs the configuration's full Refresh.
		''' </summary>
		Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
			_cfg.Refresh()
		End Sub

		Sub ADDSUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields
		        ' Opens another screen of this configuration type, passing a newly constructed
		        ' SpawnParameters with no values set on it.
		        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters(), False)
		    End With
		    
		End Sub
		Sub MAIN_EDITMAINADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields 
		        ' Opens the address editor as a dialog on the current main address. Its returned
		        ' Fields are cast to the address editor's Fields so that the chosen AddressID can
		        ' be read back.
		        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.MainAddressID})
		        Dim addressFields As MIRELIA.Main.Screens.Address.Editor.Fields = CType(result.Fields, MIRELIA.Main.Screens.Address.Editor.Fields)
		        ' On anything but Cancel the new ID is stored and MainAddressID_TextChanged
		        ' reloads the six address boxes. The screen is then marked dirty and permissions
		        ' are recomputed, so Save can become Enabled.
		        If result.Result <> DialogResult.Cancel Then
		            .MainAddressID = addressFields.AddressID
		            _cfg.BusinessLogic.MainAddressID_TextChanged(sender, e)
		            _cfg.DataBinder.IsDirty = True
		        	_cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
		        End If
		    End With
		    
		End Sub
		''' <summary>
		''' Mirrors the main-address handler for the invoice address: the dialog's AddressID
		''' replaces InvoiceAddressID and the invoice boxes are reloaded before the screen is marked
		''' dirty.
		''' </summary>
		Sub MAIN_EDITINVOICEADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields 
		        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.InvoiceAddressID})
		        Dim addressFields As MIRELIA.Main.Screens.Address.Editor.Fields = CType(result.Fields, MIRELIA.Main.Screens.Address.Editor.Fields)
		        If result.Result <> DialogResult.Cancel Then
		            .InvoiceAddressID = addressFields.AddressID
		            _cfg.BusinessLogic.InvoiceAddressID_TextChanged(sender, e)
		            _cfg.DataBinder.IsDirty = True
		        	_cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
		        End If
		    End With
		    
		End Sub
		Sub CONTACT_ADDCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields
		        
		        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Contact.Editor.Configuration), New MIRELIA.Main.Screens.Contact.Editor.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID})
		        ' The screen refreshes only while it has no unsaved edits, because Refresh reloads
		        ' the supplier and would discard them. It then refreshes only when the dialog was
		        ' not cancelled or its result has HasRowVersionValidation set. Example: with
		        ' IsDirty True, a newly added contact is not shown until the user saves or
		        ' cancels.
		        If Not _cfg.DataBinder.IsDirty Then
		            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
		                _cfg.Refresh()
		            End If
		        End If
		        
		    End With
		    
		End Sub
		Sub CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields
		        
		        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID})
		        ' Same refresh rule as the add-contact handler, applied after the contact log
		        ' editor closes.
		        If Not _cfg.DataBinder.IsDirty Then
		            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
		                _cfg.Refresh()
		            End If
		        End If
		        
		    End With
		    
		End Sub

		''' <summary>
		''' Keyboard map for the screen. F7 and F8 move focus backward and forward between controls.
		''' F12 and F11 only focus the Save or Cancel button of the selected Main or Contact tab.
		''' Alt+S and Alt+C also run that button's handler, but only when its current permission is
		''' Enabled. When the ContactLog tab is selected, the Save and Cancel keys do nothing.
		''' </summary>
		Sub KeyDown(ByVal e As KeyEventArgs)
		
			Try
		        With _cfg
					If e.KeyCode = Keys.F7 Then
						.SelectNextControl(.Screen.ActiveControl,False)
		                
					ElseIf e.KeyCode = Keys.F8 Then
						.SelectNextControl(.Screen.ActiveControl,True)

					ElseIf e.KeyCode = Keys.F12 Then
					    If .Fields.Tabs.SelectedTab = "Main" Then
						    Me._cfg.Fields.MainSaveButton.Select
						End If			
		                If .Fields.Tabs.SelectedTab = "Contact" Then
							Me._cfg.Fields.ContactSaveButton.Select
						End If			

			        ElseIf e.Alt And e.KeyCode = Keys.S Then
		                ' Reached for Alt+S, which the ElseIf tests as e.Alt And (e.KeyCode =
		                ' Keys.S), because = binds tighter than And. The save handlers receive
		                ' Nothing for sender and e, and each checks the Enabled permission again
		                ' itself.
		                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
		                    .Fields.MainSaveButton.Select
							.BusinessLogic.MainSaveButton_Click(Nothing,Nothing)
		                End If
						If .Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
		                    .Fields.ContactSaveButton.Select
							.BusinessLogic.ContactSaveButton_Click(Nothing,Nothing)
						End If
		            
					ElseIf e.KeyCode = Keys.F11 Then
		                If .Fields.Tabs.SelectedTab = "Main" Then
		                    Me._cfg.Fields.MainCancelButton.Select
		                End If
						If .Fields.Tabs.SelectedTab = "Contact" Then
							Me._cfg.Fields.ContactCancelButton.Select
						End If
						
					ElseIf e.Alt And e.KeyCode = Keys.C Then
		                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
		                    .Fields.MainCancelButton.Select
			                ' Both tabs share one cancel handler, which acts on the whole supplier
			                ' record.
			                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
		                End If
						If .Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
		                    .Fields.ContactCancelButton.Select
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

		            End If
		        End With
		    Catch ex As Common.Structures.ScreenDataException
		        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
		        ' Any other exception is recorded with the exception object and no user message of
		        ' its own.
		        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		    Finally
		        ' Runs whether or not an exception occurred, so an abort set anywhere during the
		        ' key handling is escalated to ScreenCriticalError.
		        If Me._cfg.IsAbortAndClose Then
		            My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "KeyDown")
		        End If
		    End Try
		    
		End Sub

#End Region

#Region "Grid event handlers"	
		''' <summary>
		''' Loads the contact grid on demand. The grid is initialised the first time, then either
		''' the cached rows are kept or DataBinder.Refresh_ContactGrid reloads them. After a reload
		''' the grid's dependency permission is set to Enabled.
		''' </summary>
		Sub RefreshGrids_ContactTab(ByVal sender As Object, ByVal e As EventArgs)

			If _cfg.Fields.ContactGrid.IsInitialised = False Then
				_cfg.Fields.ContactGrid.Initialise()
			End If

			' The reload is skipped only when all three hold: the screen is initialised, the grid
			' has no unsaved edits, and ContactGrid_DATA reports a usable cache. Example: before
			' _cfg.IsInitialised becomes True the cache is not consulted, so the grid reloads.
			If _cfg.IsInitialised = True AndAlso Not _cfg.Fields.ContactGrid.IsDirty AndAlso ContactGrid_DATA.IsValid Then
				Return
			End If

			_cfg.DataBinder.Refresh_ContactGrid()
			_cfg.Fields.ContactGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


		End Sub
		''' <summary>
		''' Returns at once while a tab filter refresh is in progress or while TabFilterEventTally
		''' has events. With valid tab filters it follows the same initialise, cache check and
		''' reload steps as the contact grid. With invalid filters the grid is cleared and its
		''' dependency permission set to Disabled.
		''' </summary>
		Sub RefreshGrids_ContactLogTab(ByVal sender As Object, ByVal e As EventArgs)

			If _cfg.IsScreenTabFilterRefreshInProgress Then Return
			If _cfg.TabFilterEventTally.HasEvents Then Return

			If _cfg.DataBinder.ContactLogTabFilters_IsValid Then

				If _cfg.Fields.ContactLogGrid.IsInitialised = False Then
					_cfg.Fields.ContactLogGrid.Initialise()
				End If

				If _cfg.IsInitialised = True AndAlso Not _cfg.Fields.ContactLogGrid.IsDirty AndAlso ContactLogGrid_DATA.IsValid Then
					Return
				End If

				_cfg.DataBinder.Refresh_ContactLogGrid()
				_cfg.Fields.ContactLogGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


			Else
				_cfg.Fields.ContactLogGrid.Clear()
				_cfg.Fields.ContactLogGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
			End If

		End Sub


        ''' <summary>
        ''' Writes the row's validity into its ISVALID column, which ContactGrid_IsValid later
        ''' scans, then recomputes the Contact tab permissions. A Nothing row skips the write but
        ''' still refreshes permissions.
        ''' </summary>
        Sub ContactGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            
			If row IsNot Nothing Then row.Value(Fields.ContactGrid_Columns.COLUMN_ISVALID) = Me.ContactGrid_RowIsValid(row)
            
            'Call screen permissions sub but pass the grid name.
            Me.Contact_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ContactGrid.Name)
        
        End Sub
        
				''' <summary>
				''' Runs GridChanged first, then handles the key-contact flag. When IsKeyContact is
				''' switched on for a row, every data row whose CONTACTID differs from that row's
				''' ContactID has ISKEYCONTACT set to False. Example: ticking the flag on one
				''' contact clears it on the other contacts, while the edited row keeps it.
				''' </summary>
				Sub ContactGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
					
					With _cfg.Fields
                        Me.ContactGrid_GridChanged(sender, row)
                        
						If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso row.Value(column) Then
							For Each rowOther As DataRow In .ContactGrid.Data.Rows
								If rowOther.Field(Of Nullable(Of Integer))(Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
									rowOther.SetField(Silos.Contact.Fields.ISKEYCONTACT, False)
								End If
							Next
						End If
					End With
				
				End Sub
			
				''' <summary>
				''' Only the edit button is handled; other button names reach an empty Case Else. A
				''' row whose ContactID is Nothing opens nothing. Otherwise the contact editor opens
				''' on that ID, and the screen refreshes unless the dialog was cancelled without
				''' HasRowVersionValidation.
				''' </summary>
				Sub ContactGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			
					With _cfg.Fields
                        
						Select Case buttonName
			
							Case "CONTACTGRID_EDITCONTACTBUTTON"
								If row.Value(Fields.ContactGrid_Columns.ContactID) Is Nothing = False Then
						            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Contact.Editor.Configuration), New MIRELIA.Main.Screens.Contact.Editor.SpawnParameters() With {.ContactID = row.Value(Fields.ContactGrid_Columns.ContactID)})
						            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						                _cfg.Refresh()
						            End If
								End If
							Case Else
			
						End Select
			
					End With
			
				End Sub
				'ContactLogGrid.
				
				Sub ContactLogGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			
					With _cfg.Fields
                        
						' Same as the contact grid's button handler, for the edit button of a
						' contact log row keyed by ContactLogID.
						Select Case buttonName
			
							Case "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"
								If row.Value(Fields.ContactLogGrid_Columns.ContactLogID) Is Nothing = False Then
						            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters() With {.ContactLogID = row.Value(Fields.ContactLogGrid_Columns.ContactLogID)})
						            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						                _cfg.Refresh()
						            End If
								End If
							Case Else
			
						End Select
			
					End With
			
				End Sub
				Friend Sub ContactGrid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			
                    
                    ' Only clicks in the error button column act. A row with its error flag set
                    ' shows its error text, or a fixed fallback message when that text is empty;
                    ' rows without the flag do nothing.
                    With _cfg.Fields
                        'ErrorButtonColumn: show error message.
                        If column.Equals(Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON)
                            If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG) Then
                                If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT) <> ""
                                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT)), False)
                                Else
                                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                                End If
                            End If
                        End If

                    End With
			
				End Sub	
			
				Friend Sub ContactGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			
					With _cfg.Fields
                        ' A double-click runs the edit button's action when that button is
                        ' Enabled. It also does so when the button is ReadOnly, is not a data
                        ' action and is not modal. Example: a Disabled edit button never opens the
                        ' editor by double-click.
                        If Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                        OrElse (Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                        AndAlso Not Fields.ContactGrid_Columns.EditContactButton.IsDataAction _
                        AndAlso Not Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.IsModal) Then Me.ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACTBUTTON", row)
					End With
				
				End Sub	
			
				'ContactLogGrid.	
				Friend Sub ContactLogGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			
					With _cfg.Fields
                        ' Same permission test as the contact grid's double-click, applied to the
                        ' contact log's edit button.
                        If Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                        OrElse (Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                        AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.IsDataAction _
                        AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.IsModal) Then Me.ContactLogGrid_ButtonClick(sender, "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", row)
					End With
                    
				End Sub	
			
		
#End Region
#Region "ContactLog - ContactIDFilterComboBox: event handler"

		Sub ContactLog_ContactIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
				With _cfg.Fields
                    ' The tally is raised while the cached contact log rows are dropped and
                    ' lowered again before the explicit refresh. RefreshGrids_ContactLogTab
                    ' therefore sees no pending events when it is called and goes on to load rows
                    ' for the new filter value.
                    _cfg.TabFilterEventTally.Increment()
					ContactLogGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    Me._cfg.BusinessLogic.RefreshGrids_ContactLogTab(sender,e)
				End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "ContactLog_ContactIDFilterComboBox_SelectedValueChanged")
                End If
            End Try
		End Sub
		

#End Region

#Region "Toolbox control event handlers: Main tab"

		''' <summary>
		''' Fills the six invoice address boxes from the address record, making a separate
		''' APSV.DataLayer.Address.Get call on the same ID for each box. When InvoiceAddressID is
		''' Nothing, all six boxes are cleared.
		''' </summary>
		Sub InvoiceAddressID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
	
		    Try
		        With _cfg.Fields
		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoiceAddress1TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
					Else
				        .InvoiceAddress1TextBox.Value = Nothing
					End If

		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoiceAddress2TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
					Else
				        .InvoiceAddress2TextBox.Value = Nothing
					End If

		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoiceAddress3TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
					Else
				        .InvoiceAddress3TextBox.Value = Nothing
					End If

		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoiceCountyTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
					Else
				        .InvoiceCountyTextBox.Value = Nothing
					End If

		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoicePostcodeTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
					Else
				        .InvoicePostcodeTextBox.Value = Nothing
					End If

		
				    If .InvoiceAddressID IsNot Nothing Then
				        .InvoiceTownTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
					Else
				        .InvoiceTownTextBox.Value = Nothing
					End If

		        End With
				
		    Catch ex As Common.Structures.ScreenDataException
		        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
		        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		    Finally
		        If Me._cfg.IsAbortAndClose Then
		            My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "InvoiceAddressID_TextChanged")
		        End If
		    End Try
		End Sub

		''' <summary>
		''' Same as the invoice handler, for MainAddressID and the six main address boxes.
		''' </summary>
		Sub MainAddressID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
	
		    Try
		        With _cfg.Fields
		
				    If .MainAddressID IsNot Nothing Then
				        .MainAddress1TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
					Else
				        .MainAddress1TextBox.Value = Nothing
					End If

		
				    If .MainAddressID IsNot Nothing Then
				        .MainAddress2TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
					Else
				        .MainAddress2TextBox.Value = Nothing
					End If

		
				    If .MainAddressID IsNot Nothing Then
				        .MainAddress3TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
					Else
				        .MainAddress3TextBox.Value = Nothing
					End If

		
				    If .MainAddressID IsNot Nothing Then
				        .MainCountyTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
					Else
				        .MainCountyTextBox.Value = Nothing
					End If

		
				    If .MainAddressID IsNot Nothing Then
				        .MainPostcodeTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
					Else
				        .MainPostcodeTextBox.Value = Nothing
					End If

		
				    If .MainAddressID IsNot Nothing Then
				        .MainTownTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
					Else
				        .MainTownTextBox.Value = Nothing
					End If

		        End With
				
		    Catch ex As Common.Structures.ScreenDataException
		        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
		        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		    Finally
		        If Me._cfg.IsAbortAndClose Then
		            My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "MainAddressID_TextChanged")
		        End If
		    End Try
		End Sub

		''' <summary>
		''' A change to the supplier name marks the screen dirty and recomputes Main tab
		''' permissions; the notes, reference number, telephone and VAT handlers below do the same.
		''' Old and new text are not compared, so every TextChanged raise counts as an edit.
		''' </summary>
		Sub SupplierNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		
			Try
				With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If Me._cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierNameTextBox_TextChanged")
				End If
			End Try
			
		End Sub
		Sub SupplierNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		
			Try
				With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If Me._cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierNotesTextBox_TextChanged")
				End If
			End Try
			
		End Sub
		Sub SupplierReferenceNumberTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		
			Try
				With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If Me._cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierReferenceNumberTextBox_TextChanged")
				End If
			End Try
			
		End Sub
		Sub TelephoneNumberTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		
			Try
				With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If Me._cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "TelephoneNumberTextBox_TextChanged")
				End If
			End Try
			
		End Sub
		Sub VATNumberTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		
			Try
				With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If Me._cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "VATNumberTextBox_TextChanged")
				End If
			End Try
			
		End Sub
#End Region

#Region "Control permissions logic"

		''' <summary>
		''' Keeps Main tab controls in step with the dirty flag. Save is Enabled only when the
		''' screen is dirty and Main_IsValid holds. Cancel is Enabled when the screen is dirty or no
		''' SupplierID exists yet. The wider switches run only when the dirty state differs from the
		''' last one seen.
		''' </summary>
		Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, _
		Optional ByVal gridName As String = Nothing)
		
			Const MODAL_PERMISSIONTYPE_WHEN_ISDIRTY As PermissionType = PermissionType.ReadOnly
			Const MODAL_PERMISSIONTYPE_WHEN_NOTDIRTY As PermissionType = PermissionType.Enabled

			Const MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_VALID As PermissionType = PermissionType.Enabled
			Const MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_NOTVALID As PermissionType = PermissionType.Disabled

			Const MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_ISDIRTY As PermissionType = PermissionType.Enabled
			Const MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_NOTDIRTY As PermissionType = PermissionType.Disabled

			' A Static local in an instance method keeps its value per BusinessLogic instance
			' between calls, starting False. Example: the first edit sets IsDirty True, and since
			' True <> False the main form turns modal and the menus and other tabs become
			' ReadOnly. Later edits while still dirty skip that block. Main and Contact keep
			' separate flags, though both set App.MainForm.IsModal.
			Static s_Main_isModal As Boolean
		
		    With _cfg.Fields
			
				Dim modalPermissionType As PermissionType
				Dim controlsavePermissionType As PermissionType

		        ' The Main tab counts as modal exactly when the data binder is dirty.
		        Dim currentIsModal As Boolean = _cfg.DataBinder.IsDirty
                Dim currentIsValid As Boolean = True
				
				If Not Me.Main_IsValid 
					currentIsValid = False
				End If
				
		        If currentIsModal <> s_Main_isModal Then

		            s_Main_isModal = currentIsModal

		            'set mainform modal property
		            App.MainForm.IsModal = currentIsModal
					
					' While dirty, other windows, menus and tabs become read-only, and Delete and
					' Add Supplier are unavailable. Once clean, all of them are available again.
					If currentIsModal = True Then
		                modalPermissionType = MODAL_PERMISSIONTYPE_WHEN_ISDIRTY
						controlsavePermissionType = PermissionType.Disabled
					Else
		                modalPermissionType = MODAL_PERMISSIONTYPE_WHEN_NOTDIRTY
						controlsavePermissionType = PermissionType.Enabled
					End If
		
					'disable mainform windows
		            App.MainForm.SetNonActiveWindows(modalPermissionType)
			
					'non-modal (but interactive) window non-modal behaviour - dependent upon controltype
		            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
			
					' Passes "Main" so that every tab except the one being edited is switched.
					Me.SetScreenTabModalPermissionType("Main", modalPermissionType)
		   			
					.DeleteButton.ControlPermissions.ModalPermissionType = controlsavePermissionType
		
					.AddSupplierButton.ControlPermissions.ModalPermissionType = controlsavePermissionType
		
	
		        End If
		
				'individual control modal logic
				If currentIsModal AndAlso currentIsValid Then
		            .MainSaveButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_VALID

		        Else
		            .MainSaveButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_NOTVALID 'Save is always visible but only enabled when modal and the data is ok to save
		        End If		
		            
				'control cancel button setting
				If currentIsModal OrElse _cfg.Fields.SupplierID Is Nothing Then
		            ' Cancel is also available on a new supplier with no edits, so an unsaved new
		            ' screen can still be closed.
		            .MainCancelButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_ISDIRTY
				Else
		            .MainCancelButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_NOTDIRTY
				End If

		    End With

		End Sub

		''' <summary>
		''' Contact tab counterpart of Main_RefreshControlPermissions. The screen counts as modal
		''' when either the data binder or the contact grid is dirty, and validity comes from
		''' ContactGrid_IsValid instead of Main_IsValid.
		''' </summary>
		Sub Contact_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, _
		Optional ByVal gridName As String = Nothing) 
			
			Const MODAL_PERMISSIONTYPE_WHEN_ISDIRTY As PermissionType = PermissionType.ReadOnly
			Const MODAL_PERMISSIONTYPE_WHEN_NOTDIRTY As PermissionType = PermissionType.Enabled

			Const MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_VALID As PermissionType = PermissionType.Enabled
			Const MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_NOTVALID As PermissionType = PermissionType.Disabled

			Const MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_ISDIRTY As PermissionType = PermissionType.Enabled
			Const MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_NOTDIRTY As PermissionType = PermissionType.Disabled

			Static s_Contact_isModal As Boolean
		
		    With _cfg.Fields
			
				Dim modalPermissionType As PermissionType
				Dim controlsavePermissionType As PermissionType

		        Dim currentIsModal As Boolean = _cfg.DataBinder.IsDirty
				' Grid edits alone also lock the screen. Example: IsDirty False with
				' ContactGrid.IsDirty True still gives currentIsModal True.
				If _cfg.Fields.ContactGrid.IsDirty Then currentIsModal = True
                Dim currentIsValid As Boolean = True
				
				' ContactGrid_IsValid returns True for a Disabled grid or one with no data table,
				' so Save then depends on dirtiness alone.
				If Not Me.ContactGrid_IsValid 
					currentIsValid = False
				End If
				
		        If currentIsModal <> s_Contact_isModal Then

		            s_Contact_isModal = currentIsModal

		            'set mainform modal property
		            App.MainForm.IsModal = currentIsModal
					
					If currentIsModal = True Then
		                modalPermissionType = MODAL_PERMISSIONTYPE_WHEN_ISDIRTY
						controlsavePermissionType = PermissionType.Disabled
					Else
		                modalPermissionType = MODAL_PERMISSIONTYPE_WHEN_NOTDIRTY
						controlsavePermissionType = PermissionType.Enabled
					End If
		
					'disable mainform windows
		            App.MainForm.SetNonActiveWindows(modalPermissionType)
			
					'non-modal (but interactive) window non-modal behaviour - dependent upon controltype
		            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
			
					Me.SetScreenTabModalPermissionType("Contact", modalPermissionType)
		   			
					.DeleteButton.ControlPermissions.ModalPermissionType = controlsavePermissionType
		
					.AddSupplierButton.ControlPermissions.ModalPermissionType = controlsavePermissionType
		
					
			        ' Contact additionally disables Add Contact while dirty. The grid's edit
			        ' button takes the plain modal type: ReadOnly while dirty, Enabled once clean.
			        .Contact_AddContactButton.ControlPermissions.ModalPermissionType = controlsavePermissionType
			
					Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ModalPermissionType = modalPermissionType
			
	
		        End If
		
				'individual control modal logic
				If currentIsModal AndAlso currentIsValid Then
		            .ContactSaveButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_VALID

		        Else
		            .ContactSaveButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLSAVEPERMISSIONTYPE_WHEN_ISDIRTY_AND_NOTVALID 'Save is always visible but only enabled when modal and the data is ok to save
		        End If		
		            
				'control cancel button setting
				If currentIsModal OrElse _cfg.Fields.SupplierID Is Nothing Then
		            .ContactCancelButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_ISDIRTY
				Else
		            .ContactCancelButton.ControlPermissions.ModalPermissionType = MODAL_CONTROLCANCELPERMISSIONTYPE_WHEN_NOTDIRTY
				End If
				' Applied on every call, so grid permission changes take effect even when the
				' modal state did not change.
				.ContactGrid.ApplyPermissionType()

		    End With
		End Sub

        ''' <summary>
        ''' Sets the modal permission on each of the three screen tabs except the one named. A name
        ''' matching none of "Main", "Contact" or "ContactLog" sets all three.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

            With _cfg.Fields
                'Set modal permission type per screen tab.
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Contact" Then
                    .ContactTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ContactLog" Then
                    .ContactLogTab.ControlPermissions.ModalPermissionType = permissionType
                End If

            End With
        End Sub
		
		''' <summary>
		''' Only the supplier name is required; every other field may be empty.
		''' </summary>
		Function Main_IsValid As Boolean

			' Only a Nothing Value fails; any other value, whatever its content, passes.
			With _cfg.Fields
			
				'The supplier name is required.
                If .SupplierNameTextBox.Value Is Nothing _
                Then
                    'Return false.
                    Return False
                End If
	
        	End With
        	
			'Return true as no conditions have been met.
     		Return True

		End Function
		''' <summary>
		''' Returns True for a Disabled grid or one with no data table; otherwise any row whose
		''' ISVALID cell holds False fails the grid. When no row is flagged and the grid is dirty,
		''' the result comes from ContactGrid_RowIsValid on the current row. Example: a dirty grid
		''' whose rows are all valid, but with no current row, returns False and leaves Contact Save
		''' Disabled.
		''' </summary>
		Function ContactGrid_IsValid As Boolean

			With _cfg.Fields
			
				'If the grid is unavailable or has no data, then always return true.
				If .ContactGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ContactGrid.Data Is Nothing
					Return True
				End If	
			
		        ' A row whose ISVALID cell is null gives Not Nothing, which GetValueOrDefault turns into False,
		        ' so such a row does not count as invalid.
		        Dim hasInvalidRow As Boolean = .ContactGrid.Data.AsEnumerable.Any(Function(row) (Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName)).GetValueOrDefault())
				If Not hasInvalidRow AndAlso .ContactGrid.IsDirty Then
		        	Return ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True))
		        Else
		            Return Not hasInvalidRow
		        End If

        	End With

		End Function
		''' <summary>
		''' Only a missing row is invalid; any existing row passes.
		''' </summary>
		Function ContactGrid_RowIsValid(ByVal row As GridRow) As Boolean

			With _cfg.Fields
				
				If row Is Nothing = True Then	
					Return False
				End If	
			
		        Return True

        	End With
        	
		End Function

#End Region

#Region "State"

		''' <summary>
		''' Add and Edit are always opposites here, decided by whether SupplierID is Nothing.
		''' </summary>
		Protected Function GetState As State
		
	        With _cfg.Fields
                
                ' A missing SupplierID means the screen is adding a new supplier; otherwise it edits
                ' an existing one.
                Dim state As New State(.SupplierID Is Nothing, Not .SupplierID Is Nothing)
	            Return state
                
			End With
        	
		End Function
		
	    ''' <summary>
	    ''' Resets tab and button permissions, sets the add-mode overrides, then applies the result.
	    ''' The overrides only take effect through the ApplyPermissionType calls at the end, so that
	    ''' order must be kept.
	    ''' </summary>
	    Sub RefreshState() 'Use when first loading or refreshing the state on an existing form.
	
	        Try
	            ' Returns before any permission is touched while a tab filter refresh is in
	            ' progress; the Finally still runs.
	            If _cfg.IsScreenTabFilterRefreshInProgress Then Return

	            ' The state is recalculated on every call, so a SupplierID that has been filled in
	            ' since the last call moves the screen from add mode to edit mode.
	            With _cfg.Fields
	
					'Set form state.
					_currentState = Me.GetState
	
	                'Set the screen tab permission states to default. 
	                .MainTab.ControlPermissions.ResetState()
	                .ContactTab.ControlPermissions.ResetState()
	                .ContactLogTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .ContactTab.Name Then
						.ContactTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .ContactTab.Name Then
		                .ContactSaveButton.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .ContactLogTab.Name Then
						.ContactLogTab.ControlPermissions.ResetState()
					End If
					
		            
	                
					'Set the control permission states to default.
	            	.DeleteButton.ControlPermissions.ResetState()
	            	.AddSupplierButton.ControlPermissions.ResetState()
	            	.Main_EditMainAddressButton.ControlPermissions.ResetState()
	            	.Main_EditInvoiceAddressButton.ControlPermissions.ResetState()
		            
			        ' In add mode the Contact and ContactLog tabs, Delete, Add Supplier and both
			        ' address edit buttons are made unavailable. A selected tab that is switched
			        ' off falls back to the default tab.
			        If _currentState.Add Then
			            'Overide default state per tab.
			            .ContactTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
	
						' In add mode a selected Contact tab that has just been disabled is left
						' for the default tab. The ContactSaveButton check that follows then only
						' matches if Contact is still the selected tab.
						If .Tabs.SelectedTab = .ContactTab.Name Then
			                'Set the selected tab to the default tab if the state of the control has been switched off.
			                .Tabs.SelectDefaultTab(False)
						End If
			
						If .Tabs.SelectedTab = .ContactTab.Name Then
							.ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
						End If
					End If
		            
			        If _currentState.Add Then
			            'Overide default state per tab.
			            .ContactLogTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
	
						If .Tabs.SelectedTab = .ContactLogTab.Name Then
			                'Set the selected tab to the default tab if the state of the control has been switched off.
			                .Tabs.SelectDefaultTab(False)
						End If
			
					End If
		            
			        If _currentState.Add Then
	
				        'Overide default state per control.
				        .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			
					End If
						
			        If _currentState.Add Then
	
				        'Overide default state per control.
				        .AddSupplierButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			
					End If
						
			        If _currentState.Add Then
	
				        'Overide default state per control.
				        .Main_EditMainAddressButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			
					End If
						
			        If _currentState.Add Then
	
				        'Overide default state per control.
				        .Main_EditInvoiceAddressButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			
					End If
						
	                'Set permission states on all controls which will not alter state again. Any further changes to permissions dependent upon logic should be carried out 
	                'in the xxx_refreshcontrolpermissions sub - which can be called by the code at the trigger points as and when required.
		            .DeleteButton.ControlPermissions.ApplyPermissionType()
		            ' All applying happens after every override above, so in add mode these
		            ' controls show their Disabled state.
		            .AddSupplierButton.ControlPermissions.ApplyPermissionType()
		            .Main_EditMainAddressButton.ControlPermissions.ApplyPermissionType()
		            .Main_EditInvoiceAddressButton.ControlPermissions.ApplyPermissionType()
					.MainTab.ControlPermissions.ApplyPermissionType()
					.ContactTab.ControlPermissions.ApplyPermissionType()
					.ContactLogTab.ControlPermissions.ApplyPermissionType()
		            
					If .Tabs.SelectedTab = .ContactTab.Name Then
						.ContactTab.ControlPermissions.ApplyPermissionType()
					End If
		            
					If .Tabs.SelectedTab = .ContactTab.Name Then
			            .ContactSaveButton.ControlPermissions.ApplyPermissionType()
					End If
		            
					If .Tabs.SelectedTab = .ContactLogTab.Name Then
						.ContactLogTab.ControlPermissions.ApplyPermissionType()
					End If
		            
	            End With
	
	        Catch ex As Common.Structures.ScreenDataException
	           _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
	        Catch ex As Exception
	           _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
	        Finally
	            If Me._cfg.IsAbortAndClose Then
	                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "RefreshState")
	            End If
	        End Try
	    End Sub
	
#End Region

#Region "Save and cancel events"

		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) 
		
			'Set default true variable.
			Dim result As Boolean = True
			
			Dim doRefresh As Boolean = True

			Dim partialSuccess As Boolean = False
			
			' Save runs only if the button is currently Enabled, so keyboard calls with Nothing
			' arguments obey the same permission. DataBinder.Main_PreSave can stop the save before
			' anything is written. A False from Main_Save skips the Refresh, so the user's edits
			' stay on screen. A successful save ends in a full configuration Refresh.
			With _cfg.Fields
				
				'If the save button is not enabled then return.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return
				
				'If the presave event on the data binder is successful, then continue.
				If _cfg.DataBinder.Main_PreSave() = False Then Return
				
				'If the PreSave is ok, then save.
				result = _cfg.DataBinder.Main_Save()
				
				'If the Main_Save is indicating a partial save has occured, or the grid has partially saved.
				If result Then partialSuccess = True
			
				'If the save and grid save is ok.
				If result And doRefresh Then 
					
					'Refresh screen - usually when carrying out an insert and you need to return to an unpopulated screen
					_cfg.Refresh()
				
				End If	
			
			End With	

		End Sub
			
		''' <summary>
		''' This saves only the contact grid; the supplier record itself is saved from the Main tab.
		''' </summary>
		Public Sub ContactSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) 
		
			'Set default true variable.
			Dim result As Boolean = True
			
			Dim doRefresh As Boolean = True

			Dim partialSuccess As Boolean = False
			
			' Saves only the contact grid. The result of DataBinder.ContactGrid_Save, held in
			' doRefresh, decides between a full configuration Refresh and reloading just the grid.
			With _cfg.Fields
				
				'If the save button is not enabled then return.
				If .ContactSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return
				
				If result Then

					'Save the grid.
					If doRefresh Then
		                doRefresh = _cfg.DataBinder.ContactGrid_Save()
					End If
					
					'If the grid has partially saved.
					If .ContactGrid.IsPartialSuccess Then partialSuccess = True
		            
				    
					If .ContactGrid.HasError Then
						' Example: with ErrorCount 2 the message begins "2 record(s) could not be
						' saved". A grid without errors has its message cleared, so an earlier
						' message is not shown again.
						.ContactGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.",.ContactGrid.ErrorCount)
					Else
						.ContactGrid.SaveErrorMessage = Nothing
					End If
					
				End If
			
				'If the save and grid save is ok.
				If result And doRefresh Then 
					
					'Refresh screen - usually when carrying out an insert and you need to return to an unpopulated screen
					_cfg.Refresh()
				
				Else
					' When the grid save returns False, only the contact grid is reloaded, and the
					' message built above is shown if the grid still reports HasError.
					If result Then
						_cfg.DataBinder.Refresh_ContactGrid()
				        If .ContactGrid.HasError Then
							CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage, False)
						End If
			        End If
				End If	
			
			End With	

		End Sub
		Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		    
		    With _cfg.Fields
		        ' A supplier not yet saved has nothing to reload, so cancel closes the screen. The
		        ' dirty flag is cleared and permissions refreshed first, so the main form leaves
		        ' modal mode and other windows are unlocked before the close.
		        If .SupplierID Is Nothing Then
		            _cfg.DataBinder.IsDirty = False
		            Me.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing)
		            App.MainForm.CloseScreen(_cfg)
		        Else
		            ' An existing supplier is reloaded, which discards unsaved edits.
		            _cfg.Refresh()
		        End If
		    End With
		    
		End Sub	
		''' <summary>
		''' Deletion needs a Yes to the prompt. The screen closes only when DataBinder.Delete
		''' returns True; otherwise it stays open.
		''' </summary>
		Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs) 
			
		    With _cfg.Fields
				
				'If the user has not answered Yes to the confirmation prompt then do not delete.
		        If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then
		            Exit Sub
		        End If
				
		        Dim delete As Boolean = False
				
		        'Pass result to record delete function.
		        delete = _cfg.DataBinder.Delete
				
		        If delete Then
		            App.MainForm.CloseScreen(_cfg) 'Close screen
		        End If
		
		    End With
		
		End Sub	
						
		Friend Sub ContactGrid_Leave(ByVal sender As Object, ByVal e As EventArgs) 
		
			' ContactGrid_IsValid tests the whole grid, so a new current row is removed whenever
			' the grid as a whole fails that test.
			With _cfg.Fields	
				
				'If the grid row is invalid, not empty, but is new then delete it off grid here, else leave it in grid data so it can be corrected by user.
				If Not Me.ContactGrid_IsValid() _
				AndAlso .ContactGrid.CurrentRow(False) IsNot Nothing _
				AndAlso .ContactGrid.CurrentRow(False).IsNewRow _
				Then
					.ContactGrid.DeleteCurrentRow()
				End If
			End With

			
		End Sub	

		
#End Region


		Friend Sub ApplyTabCount()

			' Captions show counts read from the SCREENDATA cache item; for example, a
			' CONTACTCOUNT of 3 gives "Contacts (3)". This relies on SCREENDATA.CacheItem being
			' loaded whenever SupplierID is set.
			With _cfg.Fields

				' A new supplier has no counts, so the plain captions are used.
				If .SupplierID IsNot Nothing Then

					.Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.CONTACTCOUNT, True) & ")")
					.Tabs.SetCaption("ContactLog", "Contact Log (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.CONTACTLOGCOUNT, True) & ")")

				Else
					.Tabs.SetCaption("Contact", "Contacts")
					.Tabs.SetCaption("ContactLog", "Contact Log")

				End If

			End With

		End Sub
	End Class
	
End Namespace
