' Keeps the cache entries for the add-action screen's data and for its three combo-box lists as
' module-level state, so a single copy is shared across the application. IsValid decides whether
' these cached entries are still usable and discards the first one that is not.
Imports CloudStreet.WinForms
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace IssueAction_Add.Editor
    Module SCREENDATA
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns False if there is no main entry, or if an entry is missing from its data layer
        ''' cache or has expired. The failing entry is set to Nothing and the check stops, so later
        ''' entries go unchecked. A combo entry that is Nothing is skipped, not treated as invalid.
        ''' Because Or evaluates both sides, CacheExists runs even for an expired entry. An
        ''' ExpiryDateTime exactly equal to Date.Now already counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not APSV.DataLayer.IssueAction.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False

            If ActionPriorityIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.ActionPriority.CacheExists(ActionPriorityIDComboBox_CACHEITEM.CacheItemID) Or ActionPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then ActionPriorityIDComboBox_CACHEITEM = Nothing : Return False
            End If
            If AddedByUIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.JobEngineer.CacheExists(AddedByUIDComboBox_CACHEITEM.CacheItemID) Or AddedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then AddedByUIDComboBox_CACHEITEM = Nothing : Return False
            End If
            If PrevIssueIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.Issue_SimpleList.CacheExists(PrevIssueIDComboBox_CACHEITEM.CacheItemID) Or PrevIssueIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then PrevIssueIDComboBox_CACHEITEM = Nothing : Return False
            End If

            Return True
        End Function

        Public Property ActionPriorityIDComboBox_CACHEITEM As CacheItem
        Public Property AddedByUIDComboBox_CACHEITEM As CacheItem
        Public Property PrevIssueIDComboBox_CACHEITEM As CacheItem
    End Module
End Namespace
