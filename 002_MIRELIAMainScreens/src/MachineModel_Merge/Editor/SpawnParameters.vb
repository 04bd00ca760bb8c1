' Carries the model id the merge editor is opened with; on first load RefreshControls copies
' MachineModelID into Fields.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Interfaces

Namespace MachineModel_Merge.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        'Auto-Generated Template Version: 2023.09.13.00
        'Auto-Generated Template Type: VBNetFormEditor.txt

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _MachineModelID As Integer? = Nothing
        Public Property MachineModelID As Integer?
            Get
                Return _MachineModelID
            End Get
            Set
                ' A non-null id sets HasSpawnCallValue, but assigning Nothing afterwards does not
                ' reset it, so the flag stays True once any id has been given.
                _MachineModelID = Value
                If Value IsNot Nothing Then _
                    HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
