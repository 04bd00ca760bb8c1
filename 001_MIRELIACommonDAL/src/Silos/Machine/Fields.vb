' Holds the column-name strings used to read fields of machine data rows by name. Each value is
' spelled exactly like its field name, so code can refer to a column by the name of a member
' instead of a literal that could be mistyped. The members are public module variables, so they
' can be used without qualifying the module inside this namespace.
Namespace Silos.Machine

    Public Module Fields

        ''' <summary>
        ''' DataRow lookups by column name fall back to a case-insensitive match when no column has
        ''' the exact case, so these upper-case names still find columns returned in another case.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public COANO As String = "COANO"
        Public CUSTOMERORDERNO As String = "CUSTOMERORDERNO"
        Public DEFAULTENGINEERUID As String = "DEFAULTENGINEERUID"
        Public DELIVERYOPTIONID As String = "DELIVERYOPTIONID"
        Public HASBEENTRANSFERRED As String = "HASBEENTRANSFERRED"
        Public INSTALLATIONDATE As String = "INSTALLATIONDATE"
        Public INSTALLATIONPACK As String = "INSTALLATIONPACK"
        Public INSTALLATIONPACKSENTDATE As String = "INSTALLATIONPACKSENTDATE"
        Public LADDER As String = "LADDER"
        Public MACHINECONTROLSYSTEMID As String = "MACHINECONTROLSYSTEMID"
        Public MACHINECONTROLSYSTEMNAME As String = "MACHINECONTROLSYSTEMNAME"
        Public MACHINECUSTOMERPRICE As String = "MACHINECUSTOMERPRICE"
        Public MACHINEDISCOUNTPERCENT As String = "MACHINEDISCOUNTPERCENT"
        Public MACHINEFULLNAME As String = "MACHINEFULLNAME"
        Public MACHINEID As String = "MACHINEID"
        Public MACHINEMODELID As String = "MACHINEMODELID"
        Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
        Public MACHINEMODELNUMBER As String = "MACHINEMODELNUMBER"
        Public MACHINERANGEID As String = "MACHINERANGEID"
        Public MACHINERANGENAME As String = "MACHINERANGENAME"
        Public MACHINESUPPLIERPRICE As String = "MACHINESUPPLIERPRICE"
        Public MAINASOFTWARE As String = "MAINASOFTWARE"
        Public MAINBSOFTWARE As String = "MAINBSOFTWARE"
        Public MAZAKPO As String = "MAZAKPO"
        Public NCCONTROLUNIT As String = "NCCONTROLUNIT"
        Public NCMODEL As String = "NCMODEL"
        Public NCSERIALNO As String = "NCSERIALNO"
        Public OEMNO As String = "OEMNO"
        Public ORDERNO As String = "ORDERNO"
        Public ORDERSTATUSID As String = "ORDERSTATUSID"
        Public PREVIOUSOWNERCLIENTNAME As String = "PREVIOUSOWNERCLIENTNAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALETYPEID As String = "SALETYPEID"
        Public SALETYPENAME As String = "SALETYPENAME"
        Public SERIALNO As String = "SERIALNO"
        Public SPECIFICATIONDETAILS As String = "SPECIFICATIONDETAILS"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TRANSFERDATE As String = "TRANSFERDATE"
        Public WARRANTYENDDATE As String = "WARRANTYENDDATE"
        Public WARRANTYPERIOD As String = "WARRANTYPERIOD"
        Public WARRANTYSTARTDATE As String = "WARRANTYSTARTDATE"

        ''' <summary>
        ''' This entry sits outside the alphabetical block above but is used the same way as the
        ''' others.
        ''' </summary>
        Public MACHINEFULLNAMEANDORDERNO As String = "MACHINEFULLNAMEANDORDERNO"

    End Module

End Namespace
