' Fills and saves the issue part of an add-action editor, using the field set held by the
' configuration given to the constructor. Picking a previous issue copies its ID, priority,
' details and title into that field set, and clearing the pick clears them. Before the main save,
' the issue is saved from the same fields.
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers

Namespace IssueAction_Add.Editor
Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods
    Private _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PrevIssueIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .PrevIssueIDComboBox.SelectedValue IsNot Nothing Then
                Dim result = APSV.DataLayer.Issue_SimpleList.Get(.PrevIssueIDComboBox.SelectedValue)
                If Not result.Success Then Return New Common.Structures.CustomMethodError(result)
                ' Rows(0) is read below only after the lookup is known to be a single row, so
                ' missing or duplicate IDs end here as errors.
                If Not result.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(result)
                .IssueID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Issue_SimpleList.Fields.ISSUEID)
                .ActionPriorityIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Issue_SimpleList.Fields.ACTIONPRIORITYID)
                .IssueDetailsTextBox.Value = result.Data.Rows(0).Field(Of String)(DAL.Silos.Issue_SimpleList.Fields.ISSUEDETAILS)
                .IssueTitleTextBox.Value = result.Data.Rows(0).Field(Of String)(DAL.Silos.Issue_SimpleList.Fields.ISSUETITLE)
            Else
                .IssueID = Nothing
                .ActionPriorityIDComboBox.SelectedValue = Nothing
                .IssueDetailsTextBox.Value = Nothing
                .IssueTitleTextBox.Value = Nothing
            End If
            ' Runs after both branches so dependent state reflects loaded or cleared values alike.
            _cfg.BusinessLogic.RefreshState()
        End With
        Return New Common.Structures.CustomMethodSuccess
    End Function

    Friend Function Main_PreSave(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' IssueID is Nothing when no previous issue was picked, so this call covers both new
            ' and existing issues.
            Dim _result = APSV.DataLayer.Issue.Save(
                .ActionPriorityIDComboBox.SelectedValue,
                .DueDate,
                .IssueDetailsTextBox.Value,
                .IssueID,
                .IssueTitleTextBox.Value,
                .MachineID)
            If Not _result.Success Then Return New Common.Structures.CustomMethodError(_result)
            ' An ID already loaded from the combo box is kept; only an empty one takes the save's
            ' return value.
            If Not .IssueID.HasValue Then .IssueID = _result.ReturnValue
        End With
        Return New Common.Structures.CustomMethodSuccess
    End Function

End Class
End Namespace
