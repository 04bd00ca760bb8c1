Namespace DBUserRole.List
    ''' <summary>
    ''' The roles list has no drop-down filters, so the filter panel has no cache to check.
    ''' </summary>
    Module FILTER_PANEL_DATA
        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function
    End Module
End Namespace
