' Carries optional client, call-type and machine IDs, each backed by a private nullable field.
' Each setter turns HasSpawnCallValue on when it is given a real value. Nothing in this class
' turns the flag back off.
Imports CloudStreet.WinForms.Interfaces

Namespace Job.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' No code in this class changes this flag, so it stays False unless a caller sets it.
        ''' </summary>
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' For example, ClientID = 5 sets the flag True. A later ClientID = Nothing leaves
                ' it True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _JobTypeID As Integer? = Nothing
        Property JobTypeID As Integer?
            Get
                Return _JobTypeID
            End Get
            Set(value As Integer?)
                _JobTypeID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _MachineID As Integer? = Nothing
        Property MachineID As Integer?
            Get
                Return _MachineID
            End Get
            Set(value As Integer?)
                _MachineID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
