Imports MIRELIA.Common.DAL.Framework
Imports CloudStreet.WinForms.Interfaces

Namespace Machine.Editor
    ''' <summary>
    ''' Carries spawn settings through ISpawnParameters, where setting MachineID is what marks a
    ''' spawn call value as present.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _MachineID As Integer? = Nothing
        Public Property MachineID As Integer?
            Get
                Return _MachineID
            End Get
            Set(value As Integer?)
                _MachineID = value
                ' Only a real ID sets the flag; assigning Nothing afterwards leaves
                ' HasSpawnCallValue True, so it records that an ID was ever given.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class
End Namespace
