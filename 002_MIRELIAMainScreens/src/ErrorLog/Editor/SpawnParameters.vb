' Carries an optional error log ID and sets the interface's spawn-call flag whenever a non-null ID
' is assigned.
Imports System
Namespace ErrorLog.Editor
Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _ErrorLogID As Integer? = Nothing
    Public Property ErrorLogID As Integer?
        Get
            Return _ErrorLogID
        End Get
        Set(value As Integer?)
            ' Assigning Nothing clears the ID but leaves HasSpawnCallValue unchanged, so once any
            ' ID has been set the flag stays True.
            _ErrorLogID = value
            ' set HasSpawnCallValue flag when ID gets set
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
