Imports CloudStreet.WinForms.Interfaces

Namespace JobEngineer.Editor
  ''' <summary>
  ''' Holds spawn-call flags behind ISpawnParameters; within this class, assigning a non-null JobID
  ''' is the only step that raises HasSpawnCallValue.
  ''' </summary>
  Public Class SpawnParameters

    Implements ISpawnParameters

#Region "Spawn Handling"

    ''' <summary>
    ''' Starts False and can also be set directly, so True does not prove JobID holds a value.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No member of this class sets this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

    Private _JobID As Integer? = Nothing
    Public Property JobID As Integer?
      Get
        Return Me._JobID
      End Get
      Set(value As Integer?)
        Me._JobID = value
        ' A non-null JobID sets the spawn flag. Setting Nothing later does not clear it.
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property

  End Class
End Namespace
