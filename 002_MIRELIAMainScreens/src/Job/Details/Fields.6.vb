' Holds, at module level, the cache entries behind a job details screen and its grids and filter
' combo boxes, and decides whether each is still usable. Every IsValid treats an entry as usable
' only when its data-layer cache still reports the entry's ID and its expiry time is later than
' Date.Now. A failing entry is set to Nothing, so the next call fails at once on the null check.
' Grid modules require a main entry and treat lookup entries as optional, while the two filter
' modules require their entry only when the matching combo box on a Fields instance is Enabled.
Namespace Job.Details

    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields


#Region "MachineIssueGrid_Columns"
        ''' <summary>
        ''' Has only Shared properties, so each column slot exists once per application domain
        ''' rather than per Fields instance or per value of the structure, and each reads Nothing
        ''' until it is assigned.
        ''' </summary>
        Friend Structure MachineIssueGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property HasAction As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property HasNoAction As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IssueID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property MachineID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IssueNumber As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortIssueTitle As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IssueStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionPriorityName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortActionDetails As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditIssueButton As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property GridDropdownButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
#End Region

    End Class

    ''' <summary>
    ''' Module members are shared, so this one pair of entries serves every caller that reads
    ''' SCREENDATA, and setting a property here affects all of them.
    ''' </summary>
    Friend Module SCREENDATA


#Region "PROPERIES"
        ''' <summary>
        ''' Main job entry; IsValid fails while it is Nothing.
        ''' </summary>
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' Optional lookup entry for the acceptance contact combo box; Nothing is accepted, but a
        ''' stale entry fails validation.
        ''' </summary>
        Public Property AcceptanceCustomerContactIDComboBox_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        ''' <summary>
        ''' Returns True only when the job entry exists and is live and the contact entry is either
        ''' unset or live. Checks stop at the first failure, so a stale job entry returns before the
        ''' contact entry is examined or cleared.
        ''' </summary>
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            ' Or does not short-circuit, so CacheExists is called and ExpiryDateTime is read even
            ' when the other side has already decided the result. Expiry is inclusive: an entry
            ' expiring at 10:00:00 fails when Date.Now is exactly 10:00:00.
            If Common.Helpers.APSV.DataLayer.Job.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the entry makes later calls return False at the null check without
                ' querying the data layer again.
                CacheItem = Nothing
                Return False
            End If

            ' Unlike the main entry, an unset contact entry is not a failure.
            If Not AcceptanceCustomerContactIDComboBox_CACHEITEM Is Nothing Then
                If Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheExists(AcceptanceCustomerContactIDComboBox_CACHEITEM.CacheItemID) = False Or AcceptanceCustomerContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AcceptanceCustomerContactIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function


#End Region


    End Module


    ''' <summary>
    ''' Same pattern as SCREENDATA, with a single required entry checked against the timesheet
    ''' summary cache.
    ''' </summary>
    Friend Module TimesheetSummaryGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            ' Example: an entry whose ID the cache still holds but whose ExpiryDateTime is one
            ' second before Date.Now fails here and is cleared.
            If Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' A required service details entry plus four optional action type entries, all four validated
    ''' against the same PMActionType cache.
    ''' </summary>
    Friend Module JobPmServiceGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
        Public Property CheckAdjustActionTypeID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
        Public Property CleanActionTypeID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
        Public Property ReplaceActionTypeID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
        Public Property FurtherActionTypeID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        ''' <summary>
        ''' Checks run in declaration order: main entry, then check/adjust, clean, replace and
        ''' further. If the clean entry is stale, it is cleared and False is returned before the
        ''' replace and further entries are looked at, so they keep their values until a later call
        ''' reaches them.
        ''' </summary>
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.JobPMService_Details.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' A Nothing action type entry is skipped, not failed; the same holds for the three
            ' checks below.
            If Not CheckAdjustActionTypeID_CACHEITEM Is Nothing Then
                If Common.Helpers.APSV.DataLayer.PMActionType.CacheExists(CheckAdjustActionTypeID_CACHEITEM.CacheItemID) = False Or CheckAdjustActionTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CheckAdjustActionTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not CleanActionTypeID_CACHEITEM Is Nothing Then
                If Common.Helpers.APSV.DataLayer.PMActionType.CacheExists(CleanActionTypeID_CACHEITEM.CacheItemID) = False Or CleanActionTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CleanActionTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not ReplaceActionTypeID_CACHEITEM Is Nothing Then
                If Common.Helpers.APSV.DataLayer.PMActionType.CacheExists(ReplaceActionTypeID_CACHEITEM.CacheItemID) = False Or ReplaceActionTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ReplaceActionTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not FurtherActionTypeID_CACHEITEM Is Nothing Then
                If Common.Helpers.APSV.DataLayer.PMActionType.CacheExists(FurtherActionTypeID_CACHEITEM.CacheItemID) = False Or FurtherActionTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    FurtherActionTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' Single required entry tied to the JobCheckList cache; the items-demonstrated module below
    ''' uses the same cache but keeps its own separate entry.
    ''' </summary>
    Friend Module JobCheckList_ItemsCheckedGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.JobCheckList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' This module and the machining centre module both check the MachineInstallationDetails cache,
    ''' but each keeps its own entry, so clearing one leaves the other untouched.
    ''' </summary>
    Friend Module MachineInstallation_LatheGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.MachineInstallationDetails.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    Friend Module MachineInstallation_MachiningCentreGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.MachineInstallationDetails.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' Single required entry checked against the AdditionalDemoItem cache, with the same expiry and
    ''' clearing rule as the other grid modules.
    ''' </summary>
    Friend Module AdditionalDemoItemGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.AdditionalDemoItem.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    Friend Module JobCheckList_ItemsDemonstratedGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.JobCheckList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module


    ''' <summary>
    ''' Single required entry checked against the JobOperator cache.
    ''' </summary>
    Friend Module JobOperatorGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.JobOperator.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' Single required entry checked against the MachineIssue cache; it is cleared on the first
    ''' failed check.
    ''' </summary>
    Friend Module MachineIssueGrid_DATA


#Region "PROPERIES"
        Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False

            If Common.Helpers.APSV.DataLayer.MachineIssue.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            Return True
        End Function


#End Region


    End Module

    ''' <summary>
    ''' Unlike the grid modules, validity here depends on a control's permission state, so IsValid
    ''' needs the Fields instance to read it.
    ''' </summary>
    Friend Module TAB_JOBPMSERVICE_FILTER_DATA

#Region "PROPERIES"
        Public Property PMSectionID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        ''' <summary>
        ''' The PM section cache entry is required only while the filter combo box is Enabled. In any
        ''' other permission state this returns True whatever the entry holds. fields must not be
        ''' Nothing, and the CType throws if the combo box is not a BaseControl.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' A stale entry met in a non-Enabled state is left in place rather than cleared, so it
            ' is still there to fail once the combo box becomes Enabled.
            If CType(fields.JobPmService_PMSectionIDFilterComboBox, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                ' Here Nothing is a failure, whereas the optional lookups in the grid modules pass
                ' when Nothing.
                If PMSectionID_CACHEITEM Is Nothing Then Return False
                If Common.Helpers.APSV.DataLayer.PMSection.CacheExists(PMSectionID_CACHEITEM.CacheItemID) = False Or PMSectionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' Clearing means later calls fail on the null test above, while the combo box
                    ' stays Enabled, without asking the PMSection cache again.
                    PMSectionID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
#End Region

    End Module

    ''' <summary>
    ''' Mirrors TAB_JOBPMSERVICE_FILTER_DATA for the engineer filter, with one required entry in the
    ''' JobEngineer cache.
    ''' </summary>
    Friend Module TAB_SERVICE_FILTER_DATA


#Region "PROPERIES"
        Public Property JobEngineerID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
#End Region


#Region "FUNCTIONS"
        ''' <summary>
        ''' Same rule as the PM section filter: the engineer list is checked only while its filter
        ''' combo box is Enabled, and in that state an unset entry fails.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' The permission is read fresh on each call, so a combo box switched to Enabled after
            ' a skipped check is validated on the next call.
            If CType(fields.Service_JobEngineerIDFilterComboBox, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                If JobEngineerID_CACHEITEM Is Nothing Then Return False
                ' A stale engineer list entry is cleared here, so the next call made while Enabled
                ' fails on the null test.
                If Common.Helpers.APSV.DataLayer.JobEngineer.CacheExists(JobEngineerID_CACHEITEM.CacheItemID) = False Or JobEngineerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    JobEngineerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

#End Region


    End Module

End Namespace
