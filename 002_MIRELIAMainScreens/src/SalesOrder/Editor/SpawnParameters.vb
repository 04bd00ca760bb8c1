Namespace SalesOrder.Editor
''' <summary>
''' Carries an optional client ID and order type ID for a spawn call, with HasSpawnCallValue marking
''' whether either one was ever given a value.
''' </summary>
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The ClientID and OrderTypeID setters set this to True when given a value. Assigning Nothing
    ''' afterwards never resets it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No code here changes this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Until it is assigned, ClientID reads Nothing and HasSpawnCallValue stays False.
    ''' </summary>
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value

            If value.HasValue = True Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _OrderTypeID As Integer? = Nothing
    Public Property OrderTypeID As Integer?
        Get
            Return _OrderTypeID
        End Get
        Set(value As Integer?)
            _OrderTypeID = value

            ' Either ID alone raises the flag: setting only OrderTypeID to 4 makes it True while
            ' ClientID is still Nothing.
            If value.HasValue = True Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
