' Carries the arguments passed when the sales order details screen is opened. Assigning a
' SalesOrderID that has a value also raises HasSpawnCallValue, so a caller only needs to set the
' ID.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrder.Details

    Public Class SpawnParameters
        Implements ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SalesOrderID As Integer?
        Public Property SalesOrderID As Integer?
            Set(value As Integer?)
                Me._SalesOrderID = value
                ' Assigning Nothing later leaves HasSpawnCallValue True, because this setter never
                ' resets it to False.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
            Get
                Return Me._SalesOrderID
            End Get
        End Property
    End Class

End Namespace
