' Shared helpers that give reports a consistent header and footer. GenericHeader fills a
' HeaderProperties from its arguments plus the shared report logo and a fixed logo scale, and the
' module constants supply the default font sizes and left column width. GenericFooter stamps a
' FooterProperties with the current system date-time and optional text. The constants are public,
' so callers can reuse the same defaults elsewhere.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Models
Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Common.Reports
Module Common
    ''' <summary>
    ''' The nullable sizes default to the constants below. A caller may still pass Nothing
    ''' explicitly, and that Nothing is copied as is into the header instead of being replaced by
    ''' the default.
    ''' </summary>
    Friend Function GenericHeader(ByVal titleText As String, _
                                  Optional ByVal titleFontSize As Double? = TITLE_FONT_SIZE, _
                                  Optional ByVal subTitleText As String = Nothing, _
                                  Optional ByVal subTitleFontSize As Double? = SUBTITLE_FONT_SIZE, _
                                  Optional ByVal leftText As String = Nothing, _
                                  Optional ByVal leftFontSize As Double? = LEFT_FONT_SIZE, _
                                  Optional ByVal leftColumnWidth As Integer? = LEFT_COLUMN_WIDTH, _
                                  Optional ByVal rightText As String = Nothing, _
                                  Optional ByVal rightFontSize As Double? = RIGHT_FONT_SIZE, _
                                  Optional ByVal hideSeparatorLine As Boolean = False) As HeaderProperties
        Dim ret As New HeaderProperties() With {
            .Logo = ReportImage,
            .TitleText = titleText,
            .TitleFontSize = titleFontSize,
            .SubTitleText = subTitleText,
            .SubTitleFontSize = subTitleFontSize,
            .LeftText = leftText,
            .LeftFontSize = leftFontSize,
            .LeftColumnWidth = leftColumnWidth,
            .RightText = rightText,
            .RightFontSize = rightFontSize,
            .HideSeparatorLine = hideSeparatorLine,
            .LogoScaleFactor = LOGO_SCALE_FACTOR}
        Return ret
    End Function

    Public Function GenericFooter(Optional ByVal footerText As String = Nothing) As FooterProperties
        ' The run time is read at the moment this function is called, so a footer built early
        ' carries that earlier time.
        Dim ret As New FooterProperties() With {
            .RunDateTime = SysDateTime.Value,
            .FooterText = footerText}
        Return ret
    End Function

    Public Const TITLE_FONT_SIZE As Double = 13
    Public Const SUBTITLE_FONT_SIZE As Double = 10
    Public Const LEFT_FONT_SIZE As Double = 9
    Public Const LEFT_COLUMN_WIDTH As Integer = 200
    Public Const RIGHT_FONT_SIZE As Double = 9
    Public Const LOGO_SCALE_FACTOR As Decimal = 1
End Module
End Namespace
