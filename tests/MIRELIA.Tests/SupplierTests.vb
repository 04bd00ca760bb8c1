Imports System.Reflection
Imports System.Windows.Forms
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>
''' The suppliers' screens: the supplier selector, list and details, the supplier contact log editor
''' and the Internal Tasks list, driven as a user drives them.
''' </summary>
Partial Public Class ScreenTests

    ''' <summary>Presses Enter in a framework control, as typing does.</summary>
    Private Shared Sub PressEnter(control As Control)
        ' Takes the first child as the control that receives keys, so the framework control must
        ' hold at least one child. OnKeyDown is protected, so reflection raises it, and the inner
        ' control's KeyDown handlers run as though the user had typed Enter.
        Dim inner = control.Controls(0)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(inner, {New KeyEventArgs(Keys.Enter)})
    End Sub

    ''' <summary>Clicks the button of a grid's button column on the row whose key column holds keyValue.</summary>
    Private Shared Sub ClickGridButton(grid As Control, buttonName As String, keyName As String, keyValue As Object)
        ' Single throws unless the grid holds exactly one DataGridView.
        Dim view = grid.Controls.OfType(Of DataGridView)().Single()
        ' Equals compares boxed values, so keyValue must have the same type as the key column: an
        ' Integer ID does not match a Long cell. Single throws if no row, or more than one row,
        ' holds the key.
        Dim row = view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) Equals(CType(r.DataBoundItem, DataRowView).Row(keyName), keyValue))
        ' The button column is found by either its bound property name or its column name.
        Dim column = view.Columns.Cast(Of DataGridViewColumn)().Single(Function(c) c.DataPropertyName = buttonName OrElse c.Name = buttonName)
        ' OnCellContentClick is protected, so reflection raises it for that cell, and the grid's
        ' CellContentClick handlers run as they do for a click on the button.
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {New DataGridViewCellEventArgs(column.Index, row.Index)})
    End Sub

    Private Shared Function NewSupplier(name As String) As Integer
        ' Saves a supplier with only its name set. A failed save stops the test with the data
        ' layer's message, and ReturnValue is taken as the new supplier's ID.
        Dim result = APSV.DataLayer.Supplier.Save(Nothing, Nothing, Nothing, name, Nothing, Nothing, Nothing)
        Assert.True(result.Success, result.UserErrorMessage)
        Return CInt(result.ReturnValue)
    End Function

    ''' <summary>While set, the dialogs' message timer answers Yes to a question instead of closing it unanswered.</summary>
    Private Shared _isAnsweringYes As Boolean

    ''' <summary>Runs ask from the message loop, as a click does, and answers Yes to the question it asks.</summary>
    Private Shared Sub AnswerYes(ask As Action)
        ' The Forms timer ticks on the UI thread's message loop, so ask runs only once the loop is
        ' pumping. In the 50 ms case, that means after about 50 ms with the dialog showing.
        Dim delay As New Timer With {.Interval = 50}
        AddHandler delay.Tick, Sub()
                                   ' Stopping first makes ask run once, even though the question's
                                   ' own message loop keeps pumping ticks.
                                   delay.Stop()
                                   ' The flag is set only while ask runs, so questions raised at
                                   ' any other time are still closed unanswered.
                                   _isAnsweringYes = True
                                   ask()
                                   _isAnsweringYes = False
                                   delay.Dispose()
                               End Sub
        delay.Start()
    End Sub

    ''' <summary>
    ''' Drives one supplier details dialog through three steps: a blank name is refused, a real name
    ''' is saved, and then the supplier is deleted with the confirmation answered Yes.
    ''' </summary>
    <Fact>
    Public Sub SupplierDetails_RefusesABlankName_SavesTheSupplier_ThenDeletesIt()
        ' The screen shows the user and their permissions: logged in as the program's start does.
        If CloudStreet.WinForms.Settings.WFSV.CurrentUser Is Nothing Then
            ' The namespace is read from App.config before logging in. LogIn must return Nothing
            ' for the test to continue.
            APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
            Assert.Null(MIRELIA.Main.Program.LogIn(TestDatabase.ADMIN_USERNAME, TestDatabase.ADMIN_PASSWORD))
        End If
        ' Uses the last eight digits of the tick count to keep names apart across runs against the
        ' same database. For example, 638500000012345678 gives 12345678.
        Dim name = "Bar Feeders " & (Date.Now.Ticks Mod 100000000).ToString
        Dim supplierID As Integer? = Nothing

        RunDialog(GetType(MIRELIA.Main.Screens.Supplier.Details.Configuration), New MIRELIA.Main.Screens.Supplier.Details.SpawnParameters,
            Sub(fields)
                ' A single space counts as blank, so the save must leave SupplierID unset.
                fields.SupplierNameTextBox.Value = " "
                fields.MainSaveButton.ButtonControl.PerformClick()
                Assert.Null(fields.SupplierID)
            End Sub,
            Sub(fields)
                fields.SupplierNameTextBox.Value = name
                fields.TelephoneNumberTextBox.Value = "01632 960123"
                fields.MainSaveButton.ButtonControl.PerformClick()
                ' Captured outside the dialog so the assertions after it can check that the row is
                ' gone.
                supplierID = fields.SupplierID
                Assert.NotNull(supplierID)
                ' Reads the telephone number back from the database rather than from the screen,
                ' proving it was stored.
                Assert.Equal("01632 960123", APSV.DataLayer.Supplier.Get(supplierID).GetSingleValue(Of String)(Supplier.Fields.TELEPHONENUMBER))
            End Sub,
            Sub(fields)
                ' Delete asks for confirmation, so the click goes through AnswerYes.
                AnswerYes(Sub() fields.DeleteButton.ButtonControl.PerformClick())
            End Sub)

        Assert.Contains(_messages, Function(message) message.Contains("Please enter a Supplier Name"))
        Assert.NotNull(supplierID)
        ' Once deleted, fetching by the old ID returns no rows.
        Assert.Equal(0, APSV.DataLayer.Supplier.Get(supplierID).RowCount)
    End Sub

    <Fact>
    Public Sub SupplierList_RegionFilter_KeepsTheRegionsSuppliers_AndSkipsOnesWithoutAnAddress()
        ' Open returns at once when a data layer already exists, so the connection is made once
        ' and shared by every test.
        TestDatabase.Open()
        Dim tag = (Date.Now.Ticks Mod 100000000).ToString
        Dim address = APSV.DataLayer.Address.Save("1 Mill Lane", Nothing, Nothing, Nothing, Nothing, Nothing, "B12 0QT", "Birmingham")
        ' Only this supplier gets an address, with a B postcode. The Chucks supplier below has
        ' none.
        Assert.True(APSV.DataLayer.Supplier.Save(Nothing, CInt(address.ReturnValue), Nothing, "Gauges " & tag, Nothing, Nothing, Nothing).Success)
        NewSupplier("Chucks " & tag)

        ' As the list screen asks: first every region (kept in the cache), then the region filter
        ' over the cached rows. Region 3 is the Midlands, the region of postcode area B.
        Assert.Equal(2, APSV.DataLayer.Supplier_List.Get(tag).RowCount)
        ' The third argument is passed as False, as the list screen passes it.
        Dim names = APSV.DataLayer.Supplier_List.Get(tag, 3, False).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Supplier_List.Fields.SUPPLIERNAME))
        Assert.Equal({"Gauges " & tag}, names)
    End Sub

    <Fact>
    Public Sub SupplierSelector_SearchesByText_AndReturnsTheChosenSupplier()
        TestDatabase.Open()
        Dim tag = (Date.Now.Ticks Mod 100000000).ToString
        ' Both suppliers carry the same tag. The search text is Turner's full name, so the search
        ' should leave only Turner's row.
        Dim turnerID = NewSupplier("Turner Tooling " & tag)
        NewSupplier("Mill Spares " & tag)

        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Supplier.Selector.Configuration), New MIRELIA.Main.Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing},
            Sub(fields)
                fields.SearchTextBox.Value = "Turner Tooling " & tag
                ' The search runs on Enter, as it does when the user types.
                PressEnter(fields.SearchTextBox)
                ' Clicks Select on Turner's row. turnerID is an Integer, matching the SUPPLIERID
                ' cell's type.
                ClickGridButton(fields.Grid, "GRID_SELECTBUTTON", Supplier_Search.Fields.SUPPLIERID, turnerID)
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Dim chosen = DirectCast(result.Fields, MIRELIA.Main.Screens.Supplier.Selector.Fields)
        ' The chosen supplier comes back through the dialog's fields after OK.
        Assert.Equal(turnerID, chosen.SupplierID)
        Assert.Equal("Turner Tooling " & tag, chosen.SupplierName)
    End Sub

    <Fact>
    Public Sub SupplierContactLogEditor_RefusesABlankSubject_ThenSavesTheAction()
        TestDatabase.Open()
        Dim tag = (Date.Now.Ticks Mod 100000000).ToString
        Dim supplierID = NewSupplier("Spindle Works " & tag)

        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters With {.SupplierID = supplierID},
            Sub(fields)
                Assert.Equal("Spindle Works " & tag, fields.SupplierNameTextBox.Value)
                ' The notes and date set here stay in the fields, so the second step only has to
                ' supply a subject.
                fields.SubjectTextBox.Value = " "
                fields.NotesTextBox.Value = "Asked for a quote on a spindle rebuild."
                fields.ActionDateDatePicker.Value = Date.Today
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.SubjectTextBox.Value = "Spindle quote " & tag
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Assert.Contains(_messages, Function(message) message.Contains("Please enter a Subject"))
        With APSV.DataLayer.ContactLog.Get(SupplierID:=supplierID)
            ' Exactly one row shows that the refused save stored nothing.
            Assert.Equal(1, .RowCount)
            Assert.Equal("Spindle quote " & tag, .Data.Rows(0).Field(Of String)(ContactLog.Fields.SUBJECT))
            Assert.Equal(Date.Today, .Data.Rows(0).Field(Of Date)(ContactLog.Fields.ACTIONDATE))
        End With
    End Sub

    <Fact>
    Public Sub ActionList_ShowsOpenClientAndSupplierActions_AndDropsACompletedOne()
        TestDatabase.Open()
        Dim tag = (Date.Now.Ticks Mod 100000000).ToString
        Dim supplierID = NewSupplier("Coolant Supplies " & tag)
        Dim client = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Gear Cutters " & tag, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.True(client.Success, client.UserErrorMessage)
        ' The client's action falls due in 20 days, while the supplier's is due today. This lets
        ' the Today filter tell them apart.
        Dim clientLog = APSV.DataLayer.ContactLog_Client.Save(1, Date.Today.AddDays(20), 3, CInt(client.ReturnValue), Nothing, Nothing, Nothing, Nothing, "Call back", "Visit " & tag)
        Dim supplierLog = APSV.DataLayer.ContactLog_Supplier.Save(1, Date.Today, 2, Nothing, Nothing, Nothing, Nothing, "Chase delivery", "Coolant " & tag, supplierID)
        Assert.True(clientLog.Success AndAlso supplierLog.Success)

        ' Maps an action filter to the subjects that the action list returns for it.
        Dim subjects = Function(filter As Integer) APSV.DataLayer.ContactLog_ActionList.Get(filter).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(ContactLog_ActionList.Fields.SUBJECT)).ToList()
        Assert.Contains("Visit " & tag, subjects(MIRELIA.Common.DAL.Constants.Enums.ActionFilter.All))
        Assert.Contains("Coolant " & tag, subjects(MIRELIA.Common.DAL.Constants.Enums.ActionFilter.All))
        ' Due today: the supplier's action only.
        Assert.DoesNotContain("Visit " & tag, subjects(MIRELIA.Common.DAL.Constants.Enums.ActionFilter.Today))
        Assert.Contains("Coolant " & tag, subjects(MIRELIA.Common.DAL.Constants.Enums.ActionFilter.Today))

        ' Saves the supplier's action again, passing its own ID and filling the two arguments left
        ' as Nothing before with 1 and the current time. Afterwards, the All filter must no longer
        ' list it.
        APSV.DataLayer.ContactLog_Supplier.Save(1, Date.Today, 2, 1, Date.Now, Nothing, CInt(supplierLog.ReturnValue), "Chase delivery", "Coolant " & tag, supplierID)
        Assert.DoesNotContain("Coolant " & tag, subjects(MIRELIA.Common.DAL.Constants.Enums.ActionFilter.All))
    End Sub

End Class
