Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>The Data Admin catalogues' rules, through their silos and the database.</summary>
Public Class DataAdminTests

    Public Sub New()
        TestDatabase.Open()
    End Sub

    Private Shared Function NewName(prefix As String) As String
        Return prefix & " " & (Date.Now.Ticks Mod 100000000).ToString
    End Function

    <Fact>
    Public Sub MachineRange_InUseDeleteIsRefused_MergeMovesItsModels()
        Dim oldRange As Integer? = APSV.DataLayer.MachineRange.Save(True, Nothing, NewName("Old range")).ReturnValue
        Dim newRange As Integer? = APSV.DataLayer.MachineRange.Save(True, Nothing, NewName("New range")).ReturnValue
        Dim model = APSV.DataLayer.MachineModel.Save(True, Nothing, NewName("Model"), oldRange)
        Assert.True(model.Success, model.ExtendedErrorMessage)

        Dim delete = APSV.DataLayer.MachineRange.Delete(oldRange)
        Assert.False(delete.Success)
        Assert.False(delete.IsNotValidation)
        Assert.Contains("cannot be deleted", delete.UserErrorMessage(Nothing))

        Dim merge = APSV.DataLayer.MachineRange_MergeDuplicate.Execute(oldRange, newRange)
        Assert.True(merge.Success, merge.ExtendedErrorMessage)
        Assert.Equal(newRange, CType(merge.ReturnValue, Integer?))
        Assert.Equal(newRange, APSV.DataLayer.MachineModel.Get(MachineModelID:=model.ReturnValue).Data.Rows(0).Field(Of Integer?)(MachineModel.Fields.MACHINERANGEID))
        Assert.True(APSV.DataLayer.MachineRange.Get(MachineRangeID:=oldRange).IsEmpty)
    End Sub

    <Fact>
    Public Sub MachineControlSystem_MergeIntoItself_IsRefused()
        Dim id As Integer? = APSV.DataLayer.MachineControlSystem.Save(True, Nothing, NewName("Control")).ReturnValue
        Dim merge = APSV.DataLayer.MachineControlSystem_MergeDuplicate.Execute(id, id)
        Assert.False(merge.Success)
        Assert.Equal(Enums.ErrorType.SQLValidation, merge.ErrorType)
        Assert.False(APSV.DataLayer.MachineControlSystem.Get(False, id).IsEmpty)
    End Sub

    <Fact>
    Public Sub Region_SaveEditDelete_AndEmptyNameRefused()
        Dim name = NewName("Region")
        Dim save = APSV.DataLayer.Region.Save(Nothing, name, True)
        Assert.True(save.Success, save.ExtendedErrorMessage)
        Dim id As Integer? = save.ReturnValue
        Assert.True(APSV.DataLayer.Region.Save(id, name & " edited", False).Success)
        Dim row = APSV.DataLayer.Region.Get(False).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)(Region.Fields.REGIONID) = id)
        Assert.Equal(name & " edited", row.Field(Of String)(Region.Fields.REGIONNAME))
        Assert.False(row.Field(Of Boolean)(Region.Fields.ISACTIVE))

        Dim empty = APSV.DataLayer.Region.Save(Nothing, " ", True)
        Assert.False(empty.Success)
        Assert.Contains("Please enter a Region name", empty.UserErrorMessage(Nothing))

        Assert.True(APSV.DataLayer.Region.Delete(id).Success)
        Assert.False(APSV.DataLayer.Region.Get(False).Data.AsEnumerable().Any(Function(r) r.Field(Of Integer)(Region.Fields.REGIONID) = id))
    End Sub

End Class
