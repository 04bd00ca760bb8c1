' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Namespace CloudStreet.Reporting.Interfaces

    ''' <summary>
    ''' A report: its file name (without extension) and the layout it builds.
    ''' </summary>
    Public Interface IReport
        ReadOnly Property DocumentFileName As String
        Function GenerateReport() As Rendering.CloudStreetReport
    End Interface

End Namespace
