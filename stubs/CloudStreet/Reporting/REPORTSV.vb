' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Namespace CloudStreet.Reporting

    ''' <summary>
    ''' Report-wide settings: the colours of the heading bands.
    ''' </summary>
    Public Module REPORTSV
        Public Property ReportForeColour As Color = Color.White
        Public Property ReportBackColour As Color = Color.FromArgb(31, 73, 125)
    End Module

End Namespace
