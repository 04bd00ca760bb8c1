' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Namespace CloudStreet.Reporting.Models

    ''' <summary>
    ''' Page header: logo, title and subtitle, and a text on each side below them.
    ''' </summary>
    Public Class HeaderProperties
        Public Property Logo As Image
        Public Property LogoScaleFactor As Decimal = 1
        Public Property TitleText As String
        Public Property TitleFontSize As Double?
        Public Property SubTitleText As String
        Public Property SubTitleFontSize As Double?
        Public Property LeftText As String
        Public Property LeftFontSize As Double?
        Public Property LeftColumnWidth As Integer?
        Public Property RightText As String
        Public Property RightFontSize As Double?
        Public Property HideSeparatorLine As Boolean
    End Class

    ''' <summary>
    ''' Page footer: run date, an optional text, and the page numbers.
    ''' </summary>
    Public Class FooterProperties
        Public Property RunDateTime As Date = Date.Now
        Public Property FooterText As String
    End Class

End Namespace
