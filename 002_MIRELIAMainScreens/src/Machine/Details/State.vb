Namespace Machine.Details

    ''' <summary>
    ''' Flags set only through the constructor. A default State has every flag False.
    ''' </summary>
    Public Structure State

#Region "Fields and Properties"

        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public ReadOnly Property HasBeenTransferred As Boolean

        Public ReadOnly Property HasNoSerialNo As Boolean

        Public ReadOnly Property OrderStatusID_Cancelled As Boolean

#End Region

        ''' <summary>
        ''' Copies each argument into the property of the same name. All five parameters are
        ''' Boolean, so callers using positional arguments must keep this order, because a swapped
        ''' pair still compiles.
        ''' </summary>
        Public Sub New(Add As Boolean,
                       Edit As Boolean,
                       HasBeenTransferred As Boolean,
                       HasNoSerialNo As Boolean,
                       OrderStatusID_Cancelled As Boolean)

            ' Me. is needed because each parameter hides its property. A bare Add = Add would
            ' assign the parameter to itself and leave the property False.
            Me.Add = Add
            Me.Edit = Edit
            Me.HasBeenTransferred = HasBeenTransferred
            Me.HasNoSerialNo = HasNoSerialNo
            Me.OrderStatusID_Cancelled = OrderStatusID_Cancelled

        End Sub

    End Structure

End Namespace
