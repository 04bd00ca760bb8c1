Imports MIRELIA.Common.Helpers

Namespace MachineControlSystem_Merge.Editor


''' <summary>
''' Module members are shared, so all open instances of this screen read and clear the same two
''' cache items.
''' </summary>
Module SCREENDATA


    ' *********************************************************************
    ' DECLARE A CACHEITEM TO STORE The RECORD AT 
    ' THE SCREEN LEVEL
    ' *********************************************************************
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property NewMachineControlSystemIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Expired or evicted items are set to Nothing here as a side effect. A missing combo cache
    ''' item does not make the screen invalid, but a missing main item does.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' *********************************************************************
        ' PERMITS THE SCREEN STATE TO DETERMINE IF THE CACHE AT SCREEN LEVEL
        ' IS VALID. IF IT IS NOT VALID THEN THE SCREEN CACHEITEM IS SET TO 
        ' NOTHING WHICH WILL PERMITTE A RESELECT OF DATA FROM THE DATABASE.
        ' *********************************************************************
        If CacheItem Is Nothing Then
            Return False
        Else
            If (Not APSV.DataLayer.MachineControlSystem.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If
        End If
        ' *********************************************************************
        ' IF ANY BROKER CACHEITEM IS NOT VALID THEN RETURN FALSE AND RESET THE 
        ' CACHE ITEM ON THAT BROKER TO NOTHING
        ' *********************************************************************
        If NewMachineControlSystemIDComboBox_CACHEITEM IsNot Nothing Then
            ' The combo list came from the MachineControlSystem data layer, so its item is checked
            ' against that same cache.
            If (Not APSV.DataLayer.MachineControlSystem.CacheExists(NewMachineControlSystemIDComboBox_CACHEITEM.CacheItemID)) OrElse (NewMachineControlSystemIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                NewMachineControlSystemIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' *********************************************************************
        ' ELSE RETURN TRUE
        ' *********************************************************************
        Return True

    End Function


End Module

End Namespace
