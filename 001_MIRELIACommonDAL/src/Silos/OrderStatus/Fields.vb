' Names the two order status fields as public shared strings.
Namespace Silos.OrderStatus
Public Module Fields

    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"

End Module
End Namespace
