Imports System.Windows.Forms
Imports MIRELIA.Common.Helpers
Imports Silos = MIRELIA.Common.DAL.Silos

''' <summary>
''' The clients slice: the address, contact and contact log editors driven as a user drives them,
''' and the client data rules through the silos.
''' </summary>
Partial Public Class ScreenTests

    <Fact>
    Public Sub AddressEditor_SavesANewAddress_ThenEditsIt_ReturningItsID()
        TestDatabase.Open()
        Dim added = RunDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters,
            Sub(fields)
                fields.Address1TextBox.Value = "4 Mill Lane"
                fields.TownTextBox.Value = "Leeds"
                fields.PostcodeTextBox.Value = "ls1 4ap"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, added.Result)
        Dim addressID As Integer? = added.Fields.AddressID
        Assert.True(addressID.HasValue)

        Dim edited = RunDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters With {.AddressID = addressID},
            Sub(fields)
                Assert.Equal("4 Mill Lane", fields.Address1TextBox.Value)
                Assert.Equal("LS1 4AP", fields.PostcodeTextBox.Value)
                fields.CountyTextBox.Value = "West Yorkshire"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(addressID, CType(edited.Fields.AddressID, Integer?))
        Assert.Equal("West Yorkshire", APSV.DataLayer.Address.Get(addressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY))
    End Sub

End Class
