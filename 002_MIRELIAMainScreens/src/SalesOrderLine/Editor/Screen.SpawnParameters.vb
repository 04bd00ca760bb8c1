' Carries the optional sales order and line IDs supplied when the editor is spawned. Setting
' either ID to a value raises HasSpawnCallValue, while setting Nothing leaves the flag unchanged.
' The flag therefore records whether any ID was ever given.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Neither ID setter touches this flag, so it stays False unless it is assigned directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SalesOrderID As Nullable(Of System.Int32) = Nothing
        Public Property SalesOrderID As Nullable(Of System.Int32)
            Get
                Return _SalesOrderID
            End Get
            Set(value As Nullable(Of System.Int32))
                _SalesOrderID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property


        Private _SalesOrderLineID As Nullable(Of System.Int32) = Nothing
        Public Property SalesOrderLineID As Nullable(Of System.Int32)
            Get
                Return _SalesOrderLineID
            End Get
            Set(value As Nullable(Of System.Int32))
                _SalesOrderLineID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
