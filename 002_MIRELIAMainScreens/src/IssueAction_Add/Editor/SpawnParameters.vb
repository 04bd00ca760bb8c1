' Carries the optional IDs a caller passes when opening the add-action screen and records whether
' any was supplied. Each of the four ID setters stores its value and, when that value is not
' Nothing, sets HasSpawnCallValue. No code in the class sets HasVisibleFilterSpawnCallValue.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Namespace IssueAction_Add.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Once True it stays True, since no setter resets it. For example, setting ClientID to 5
        ''' and then back to Nothing still leaves the flag True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Integer?)
                _ClientID = value
                ' Nothing is stored but leaves the flag as it was; only a real value marks the
                ' parameters as used.
                If value Is Nothing Then Exit Property
                HasSpawnCallValue = True
            End Set
        End Property
        Private _ClientID As Integer? = Nothing

        Public Property JobID As Integer?
            Get
                Return _JobID
            End Get
            Set(ByVal value As Integer?)
                _JobID = value
                If value Is Nothing Then Exit Property
                HasSpawnCallValue = True
            End Set
        End Property
        Private _JobID As Integer? = Nothing

        Public Property MachineID As Integer?
            Get
                Return _MachineID
            End Get
            Set(ByVal value As Integer?)
                _MachineID = value
                If value Is Nothing Then Exit Property
                HasSpawnCallValue = True
            End Set
        End Property
        Private _MachineID As Integer? = Nothing


        ''' <summary>
        ''' Follows the same pattern as the other IDs. Fields has no PrevIssueID property, only
        ''' IssueID, so the two do not line up by name.
        ''' </summary>
        Public Property PrevIssueID As Integer?
            Get
                Return _PrevIssueID
            End Get
            Set(ByVal value As Integer?)
                _PrevIssueID = value
                If value Is Nothing Then Exit Property
                HasSpawnCallValue = True
            End Set
        End Property
        Private _PrevIssueID As Integer? = Nothing
    End Class
End Namespace
