' Lists the column names of the machine list results as strings named after themselves. ApplyLinq
' reads CLIENTID and ISCONFIRMEDORDER by these names when filtering cached rows.
Namespace Silos.Machine_List

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CUSTOMERORDERNO As String = "CUSTOMERORDERNO"
        Public INSTALLATIONDATE As String = "INSTALLATIONDATE"
        Public INSTALLATIONPACK As String = "INSTALLATIONPACK"
        Public INSTALLATIONPACKSENTDATE As String = "INSTALLATIONPACKSENTDATE"
        ''' <summary>
        ''' ApplyLinq reads this column as a non-nullable Boolean, so it must be present in the
        ''' results.
        ''' </summary>
        Public ISCONFIRMEDORDER As String = "ISCONFIRMEDORDER"
        Public MACHINECONTROLSYSTEMNAME As String = "MACHINECONTROLSYSTEMNAME"
        Public MACHINEFULLNAME As String = "MACHINEFULLNAME"
        Public MACHINEID As String = "MACHINEID"
        Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
        Public ORDERNO As String = "ORDERNO"
        Public SALETYPENAME As String = "SALETYPENAME"
        Public SERIALNO As String = "SERIALNO"
        Public SPECIFICATIONDETAILS As String = "SPECIFICATIONDETAILS"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public WARRANTYENDDATE As String = "WARRANTYENDDATE"
        Public WARRANTYSTARTDATE As String = "WARRANTYSTARTDATE"

    End Module

End Namespace
