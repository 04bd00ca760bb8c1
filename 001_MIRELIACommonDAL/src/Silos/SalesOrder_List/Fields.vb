Namespace Silos.SalesOrder_List
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the result-set column name, written exactly as the variable name.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CUSTOMERORDERNO As String = "CUSTOMERORDERNO"
    Public ISANCILLARY As String = "ISANCILLARY"
    Public ISMACHINE As String = "ISMACHINE"
    Public ISSERVICEEXCHANGETEXT As String = "ISSERVICEEXCHANGETEXT"
    Public ISSPAREPART As String = "ISSPAREPART"
    Public MACHINEID As String = "MACHINEID"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERNO As String = "ORDERNO"
    ''' <summary>
    ''' ORDERSTATUSID, ORDERTYPEID, SUPPLIERID, CLIENTID and MACHINEID share names with five of the
    ''' seven key properties on CacheItem. FromDate and ToDate have no matching column.
    ''' </summary>
    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public ORDERTOTAL As String = "ORDERTOTAL"
    Public ORDERTYPEID As String = "ORDERTYPEID"
    Public ORDERTYPENAME As String = "ORDERTYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SERIALNO As String = "SERIALNO"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
