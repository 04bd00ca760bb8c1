' Holds module-level cache handles for the editor's data and its two combo lists, shared by
' everything in the namespace, plus a check that they are still current. SpawnParameters carries
' the action and issue IDs that a screen is opened with.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DTO
Imports CloudStreet.WinForms.Helpers

Imports CloudStreet.WinForms.Interfaces
Imports MIRELIA.Common.DAL.Framework

Namespace IssueAction.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property JobIDComboBox_CACHEITEM As CacheItem
    Public Property AddedByUIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' The main cache must exist, while the combo caches are checked only when set. The first stale
    ''' handle found is cleared and False is returned, so later ones go unchecked. For example, with
    ''' a live main cache and an expired job list, JobIDComboBox_CACHEITEM becomes Nothing and
    ''' AddedByUIDComboBox_CACHEITEM is left as it is.
    ''' </summary>
    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' An expiry equal to Date.Now already counts as expired.
        If Not APSV.DataLayer.IssueAction.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
        If JobIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.Job_SimpleList.CacheExists(JobIDComboBox_CACHEITEM.CacheItemID) OrElse JobIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then JobIDComboBox_CACHEITEM = Nothing : Return False
        End If
        If AddedByUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.JobEngineer_List.CacheExists(AddedByUIDComboBox_CACHEITEM.CacheItemID) OrElse AddedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then AddedByUIDComboBox_CACHEITEM = Nothing : Return False
        End If
        Return True
    End Function

End Module

Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _ActionID As Integer? = Nothing
    Public Property ActionID As Integer?
        Get
            Return _ActionID
        End Get
        Set(value As Integer?)
            _ActionID = value
            ' This only ever switches the flag on; assigning Nothing later leaves it True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _IssueID As Integer? = Nothing
    Public Property IssueID As Integer?
        Get
            Return _IssueID
        End Get
        Set(value As Integer?)
            _IssueID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
