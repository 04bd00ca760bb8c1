' IsValid accepts any Fields value, including Nothing, by always returning True.
Namespace Part.Selector
Friend Module TAB_MAIN_FILTER_DATA

#Region "Business Methods"

    Public Function IsValid(fields As Fields) As Boolean

        Return True

    End Function

#End Region

End Module
End Namespace
