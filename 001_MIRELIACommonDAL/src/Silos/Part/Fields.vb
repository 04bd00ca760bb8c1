' Holds uppercase column-name strings for Part rows, including ORDERTYPENAME alongside the
' ORDERTYPEID that Save passes.
Namespace Silos.Part

    Public Module Fields
        Public ORDERTYPEID As String = "ORDERTYPEID"
        Public ORDERTYPENAME As String = "ORDERTYPENAME"
        Public PARTCODE As String = "PARTCODE"
        Public PARTDETAILS As String = "PARTDETAILS"
        Public PARTID As String = "PARTID"
        Public PARTNAME As String = "PARTNAME"
        Public PARTREMARKS As String = "PARTREMARKS"
        Public ISACTIVE As String = "ISACTIVE"
    End Module

End Namespace
