Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework

Namespace SparePart.List
Friend Module Grid_DATA

#Region " Data cache "

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Returns true if cache object is valid
    ''' </summary>
    ''' <returns></returns>
    Public Function IsValid() As Boolean
        ' Nothing is tested first so OrElse stops before CacheItemID is read; an expiry equal to
        ' now already counts as expired.
        If CacheItem Is Nothing _
            OrElse MIRELIA.Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheExists(CacheItem.CacheItemID) = False _
            OrElse (DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0) Then
            ' Cache has been purged or we are past the expiry date
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

#End Region

End Module
End Namespace
