Imports MIRELIA.Common
Namespace Machine.List
Friend Module Grid_DATA
    Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Verifica que el binding contenga información
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not Helpers.APSV.DataLayer.Machine_List.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= System.DateTime.Now Then
            ' Dropped when missing or expired, so later checks fail at once; an expiry equal to
            ' the current local time counts as expired.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module

Friend Module FILTER_PANEL_DATA
    ''' <summary>
    ''' Verifica si los filtros hacen válida a la consulta
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean
        ' Accepts any criteria, including Nothing.
        Return True
    End Function
End Module
End Namespace
