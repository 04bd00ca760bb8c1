Namespace Silos.SalesOrder
    ''' <summary>
    ''' Each value is spelled exactly like its member name. When renaming a member, leave the string
    ''' as it is, because the string is the field name the code looks up.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each member is a Public String field of a Module, so one shared copy exists and code
        ''' inside Silos.SalesOrder, or code that imports it, can write the bare name
        ''' (ACTUALDELIVERYDATE rather than Fields.ACTUALDELIVERYDATE). A new entry keeps the same
        ''' rule: upper case, value identical to the name.
        ''' </summary>
        Public ACTUALDELIVERYDATE As String = "ACTUALDELIVERYDATE"
        Public ACTUALEXCHANGERETURNDATE As String = "ACTUALEXCHANGERETURNDATE"
        ''' <summary>
        ''' Each who/when pair is a ...BYUID name beside a date name, but the suffix differs:
        ''' CANCELLED and CONFIRMED pair with DATETIME, while QUOTED and REQUISITION further down
        ''' pair with plain DATE. Check each pair's suffix rather than assuming one.
        ''' </summary>
        Public CANCELLEDBYUID As String = "CANCELLEDBYUID"
        Public CANCELLEDDATETIME As String = "CANCELLEDDATETIME"
        ''' <summary>
        ''' CLIENTID, CLIENTNAME and CLIENTCONTACTNAME are three independent keys; one does not
        ''' stand in for another.
        ''' </summary>
        Public CLIENTCONTACTNAME As String = "CLIENTCONTACTNAME"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CONFIRMEDBYUID As String = "CONFIRMEDBYUID"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public CUSTOMERORDERNO As String = "CUSTOMERORDERNO"
        Public DEFAULTENGINEERUID As String = "DEFAULTENGINEERUID"
        Public DELIVERYOPTIONID As String = "DELIVERYOPTIONID"
        ''' <summary>
        ''' Only the names of the totals live here; nothing in this module relates DELIVERYTOTAL,
        ''' GOODSTOTAL, ORDERTOTAL, PROFITTOTAL or SUPPLIERPRICETOTAL to each other.
        ''' </summary>
        Public DELIVERYTOTAL As String = "DELIVERYTOTAL"
        Public DISCOUNTPERCENT As String = "DISCOUNTPERCENT"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public FAXNO As String = "FAXNO"
        Public FIRSTNAME As String = "FIRSTNAME"
        Public GOODSTOTAL As String = "GOODSTOTAL"
        ''' <summary>
        ''' HASSALESORDERLINE and SALESORDERLINECOUNT are separate keys, so reading one gives no
        ''' value for the other.
        ''' </summary>
        Public HASSALESORDERLINE As String = "HASSALESORDERLINE"
        Public INSTALLATIONDATE As String = "INSTALLATIONDATE"
        Public INSTALLATIONPACK As String = "INSTALLATIONPACK"
        Public INSTALLATIONPACKSENTDATE As String = "INSTALLATIONPACKSENTDATE"
        Public INVOICINGINSTRUCTIONS As String = "INVOICINGINSTRUCTIONS"
        Public ISANCILLARY As String = "ISANCILLARY"
        Public ISCONFIRMED As String = "ISCONFIRMED"
        ''' <summary>
        ''' ISNOTCONFIRMED is a separate field name from ISCONFIRMED. Code that reads one of them
        ''' does not also get the other.
        ''' </summary>
        Public ISNOTCONFIRMED As String = "ISNOTCONFIRMED"
        Public ISSERVICEEXCHANGE As String = "ISSERVICEEXCHANGE"
        Public ISSPAREPART As String = "ISSPAREPART"
        Public LEGACYORDERNUMBER As String = "LEGACYORDERNUMBER"
        Public MACHINECONTROLSYSTEMID As String = "MACHINECONTROLSYSTEMID"
        Public MACHINECUSTOMERPRICE As String = "MACHINECUSTOMERPRICE"
        ''' <summary>
        ''' MACHINEDISCOUNTPERCENT is its own key, apart from the order-level DISCOUNTPERCENT.
        ''' </summary>
        Public MACHINEDISCOUNTPERCENT As String = "MACHINEDISCOUNTPERCENT"
        Public MACHINEID As String = "MACHINEID"
        Public MACHINEMODELID As String = "MACHINEMODELID"
        Public MACHINERANGEID As String = "MACHINERANGEID"
        Public MACHINESUPPLIERPRICE As String = "MACHINESUPPLIERPRICE"
        Public MAZAKPO As String = "MAZAKPO"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORDERNO As String = "ORDERNO"
        ''' <summary>
        ''' Status and type each come as an ID name and a NAME name, four distinct keys in all.
        ''' </summary>
        Public ORDERSTATUSID As String = "ORDERSTATUSID"
        Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
        Public ORDERTOTAL As String = "ORDERTOTAL"
        Public ORDERTYPEID As String = "ORDERTYPEID"
        Public ORDERTYPENAME As String = "ORDERTYPENAME"
        Public PROFITTOTAL As String = "PROFITTOTAL"
        Public QUOTEDBYUID As String = "QUOTEDBYUID"
        Public QUOTEDDATE As String = "QUOTEDDATE"
        Public REQUESTEDBYCONTACTID As String = "REQUESTEDBYCONTACTID"
        Public REQUISITIONBYUID As String = "REQUISITIONBYUID"
        Public REQUISITIONDATE As String = "REQUISITIONDATE"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINECOUNT As String = "SALESORDERLINECOUNT"
        Public SALETYPEID As String = "SALETYPEID"
        ''' <summary>
        ''' The SCHEDULED names sit apart from the ACTUAL names near the top; the two sets share no
        ''' key.
        ''' </summary>
        Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
        Public SCHEDULEDEXCHANGERETURNDATE As String = "SCHEDULEDEXCHANGERETURNDATE"
        Public SERIALNO As String = "SERIALNO"
        Public SPECIALINSTRUCTIONS As String = "SPECIALINSTRUCTIONS"
        Public SPECIFICATIONDETAILS As String = "SPECIFICATIONDETAILS"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERPRICETOTAL As String = "SUPPLIERPRICETOTAL"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public WARRANTYENDDATE As String = "WARRANTYENDDATE"
        ''' <summary>
        ''' WARRANTYPERIOD falls between WARRANTYENDDATE and WARRANTYSTARTDATE only because of
        ''' alphabetical order.
        ''' </summary>
        Public WARRANTYPERIOD As String = "WARRANTYPERIOD"
        Public WARRANTYSTARTDATE As String = "WARRANTYSTARTDATE"

        ''' <summary>
        ''' These two stand apart from the alphabetical list above. They follow the same rule: the
        ''' value matches the member name.
        ''' </summary>
        Public SALESORDERFULLNAME As String = "SALESORDERFULLNAME"
        ''' <summary>
        ''' The value reads SALEBY, not SALESBY, so a lookup spelled with SALESBY does not match
        ''' this key.
        ''' </summary>
        Public SALEBYUSERDISPLAYNAME As String = "SALEBYUSERDISPLAYNAME"

    End Module
End Namespace
