' Module-level cache handles for the merge editor, held once and shared by all screen instances
' since a Module has a single copy. DataBinder stores the loaded model row and the combo's model
' list here, and IsValid checks that both are still usable.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace MachineModel_Merge.Editor

    Module SCREENDATA

        'Auto-Generated Template Version: 2023.09.13.00
        'Auto-Generated Template Type: VBNetFormEditor.vb 

        Public Property CacheItem As CacheItem
        Public Property NewMachineModelIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False when the model item is missing, reported absent by CacheExists, or
        ''' expired, clearing that handle; a missing combo item passes, but a present one that is
        ''' absent or expired is cleared and fails. An expiry equal to the current time already
        ''' counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            'Auto-Generated Template Version: 2023.09.13.00
            'Auto-Generated Template Type: VBNetFormEditor.vb 

            If CacheItem Is Nothing Then _
                Return False
            If APSV.DataLayer.MachineModel.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            If NewMachineModelIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (APSV.DataLayer.MachineModel.CacheExists(NewMachineModelIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse NewMachineModelIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                NewMachineModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
