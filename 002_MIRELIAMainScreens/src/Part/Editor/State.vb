' Read-only value type holding three flags, named Add, Edit and OrderTypeID_AncillaryEquipment,
' which are set once through its constructor and cannot be changed after that.
Namespace Part.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property OrderTypeID_AncillaryEquipment As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, OrderTypeID_AncillaryEquipment As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.OrderTypeID_AncillaryEquipment = OrderTypeID_AncillaryEquipment
        End Sub

    End Structure

End Namespace
