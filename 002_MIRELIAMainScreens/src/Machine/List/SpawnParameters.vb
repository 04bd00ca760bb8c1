' Holds optional launch parameters for the machine list screen through ISpawnParameters. The flags
' start False, and assigning a client code or non-null search text raises both of them, so a
' caller can tell from the flags whether any value was supplied. No setter clears a flag.
Imports CloudStreet.WinForms.Interfaces

Namespace Machine.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Código del Cliente
    ''' </summary>
    Private _ClientID As System.Nullable(Of Integer) = Nothing
    Public Property ClientID As System.Nullable(Of Integer)
        Get
            Return _ClientID
        End Get

        Set(value As System.Nullable(Of Integer))
            _ClientID = value
            ' Assigning Nothing leaves the flags unchanged: after setting 5 and then Nothing,
            ' HasSpawnCallValue stays True.
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' Criterio de Búsqueda. 
    ''' Se ingresa un texto que abarca varios campos de la base de datos
    ''' </summary>
    Private _DBSearchText As String = Nothing
    Public Property DBSearchText As String
        Get
            Return _DBSearchText
        End Get

        Set(value As String)
            _DBSearchText = value
            ' An empty string is not Nothing, so it still raises both flags.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
            If value IsNot Nothing Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
