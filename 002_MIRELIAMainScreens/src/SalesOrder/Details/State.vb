' Holds a fixed snapshot of boolean flags for a sales order: whether it is being added or edited,
' its status, its type, and whether it has a line item, a machine ID or service exchange. The
' constructor sets every flag exactly once, and the read-only properties expose the flags
' unchanged afterward.
Namespace SalesOrder.Details
''' <summary>
''' As a Structure it is copied on assignment, and its default value has every flag False.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotServiceExchange As Boolean
    Public ReadOnly Property NoLineItem As Boolean
    Public ReadOnly Property NoMachineID As Boolean
    Public ReadOnly Property Open As Boolean
    Public ReadOnly Property OrderStatusID_Cancelled As Boolean
    Public ReadOnly Property OrderStatusID_Confirmed As Boolean
    Public ReadOnly Property OrderStatusID_Installed As Boolean
    Public ReadOnly Property OrderStatusIsOpenOrRequest As Boolean
    Public ReadOnly Property OrderTypeID_AncillaryEquipment As Boolean
    Public ReadOnly Property OrderTypeID_Machine As Boolean
    Public ReadOnly Property OrderTypeID_SparePart As Boolean

    ''' <summary>
    ''' All thirteen parameters are positional Booleans, so swapping two arguments still compiles.
    ''' The flags are independent, so nothing stops Add and Edit, or several OrderStatusID flags,
    ''' from being True together.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotServiceExchange As Boolean, ByVal NoLineItem As Boolean, ByVal NoMachineID As Boolean, ByVal Open As Boolean, ByVal OrderStatusID_Cancelled As Boolean, ByVal OrderStatusID_Confirmed As Boolean, ByVal OrderStatusID_Installed As Boolean, ByVal OrderStatusIsOpenOrRequest As Boolean, ByVal OrderTypeID_AncillaryEquipment As Boolean, ByVal OrderTypeID_Machine As Boolean, ByVal OrderTypeID_SparePart As Boolean)
        ' Me. is required because each parameter has the same name as its property, and VB ignores
        ' case. Inside the constructor the bare name refers to the parameter, and read-only
        ' auto-properties can be assigned only here.
        Me.Add = Add
        Me.Edit = Edit
        Me.IsNotServiceExchange = IsNotServiceExchange
        Me.NoLineItem = NoLineItem
        Me.NoMachineID = NoMachineID
        Me.Open = Open
        Me.OrderStatusID_Cancelled = OrderStatusID_Cancelled
        Me.OrderStatusID_Confirmed = OrderStatusID_Confirmed
        Me.OrderStatusID_Installed = OrderStatusID_Installed
        Me.OrderStatusIsOpenOrRequest = OrderStatusIsOpenOrRequest
        Me.OrderTypeID_AncillaryEquipment = OrderTypeID_AncillaryEquipment
        Me.OrderTypeID_Machine = OrderTypeID_Machine
        Me.OrderTypeID_SparePart = OrderTypeID_SparePart
    End Sub
End Structure
End Namespace
