Imports MIRELIA.Common.Structures

Namespace Part.List
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    ''' <summary>
    ''' Initializes a new instance of Custom Methods.
    ''' </summary>
    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Runs before the part editor opens for a new part. The editor takes the part type from the
    ''' Part Type filter and has no control to choose one, so a type must be selected first.
    ''' </summary>
    Friend Function ADDPARTBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
      If _cfg.Fields.OrderTypeIDFilterComboBox.SelectedValue Is Nothing Then
        Return New CustomMethodValidation("Please select a Part Type in the filters before adding a part.")
      End If

      Return New CustomMethodSuccess
    End Function

  End Class
End Namespace
