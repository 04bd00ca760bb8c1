' Holds screen-specific hooks that Configuration.Refresh calls. PostInitialise runs once, after
' the main tab filters are loaded. It sets IsDisplayOnLoad from whether a machine model filter is
' present, and that flag decides whether DataBinder shows the grid without any other search input.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Base
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Enumerations
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Interfaces
Imports MIRELIA.Common.Structures


Namespace Part.Selector
Public Class CustomMethods
  Inherits CloudStreet.WinForms.Base.CustomMethods

  Private _cfg As Configuration

#Region "Constructors"
  Friend Sub New(config As Configuration)
    MyBase.New()
    _cfg = config
  End Sub

#End Region

#Region "Methods and Properties"
#Region "Methods"

  Friend Function PostInitialise() As ICustomMethodResult
    With _cfg.Fields
      If .Main_MachineModelIDFilter IsNot Nothing Then
        _cfg.IsDisplayOnLoad = True
      Else
        _cfg.IsDisplayOnLoad = False
      End If
    End With

    Return New CustomMethodSuccess

  End Function

#End Region

#End Region

End Class
End Namespace
