' Builds shared report headers in two ways. MireLiaHeader uses the fixed company title, with the
' caller's text and the date as subtitle. ReportHeader uses the caller's text as the title, with
' address and contact texts from configuration. Both take the same logo and REPORT_IMAGE_SCALE, so
' changing that constant changes both headers.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Models
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports
    
    Module CustomCommon

        Public Const REPORT_TITLE As String = "MireLia Machine Tools"
        Public Const REPORT_IMAGE_SCALE As Decimal = 0.6D

        ''' <summary>
        ''' The subtitle appends the system date, so a title of Client List becomes Client List
        ''' followed by the formatted date in parentheses. The left and right texts stay Nothing.
        ''' </summary>
        Public Function MireLiaHeader(titleText As String) As CloudStreet.Reporting.Models.HeaderProperties
            Return New HeaderProperties With {
                .Logo = APSV.ReportImage,
                .TitleText = REPORT_TITLE,
                .TitleFontSize = 13,
                .LeftText = Nothing,
                .LeftFontSize = 9,
                .LeftColumnWidth = 200,
                .RightText = Nothing,
                .RightFontSize = 9,
                .HideSeparatorLine = False,
                .SubTitleText = $"{titleText} ({APSV.SysDate:ddd dd MMM yyyy})",
                .SubTitleFontSize = 10,
                .LogoScaleFactor = REPORT_IMAGE_SCALE
            }
        End Function

        ''' <summary>
        ''' Unlike MireLiaHeader, this uses the passed title as the main title. The side texts come
        ''' from configuration, which must hold exactly one row or an exception is thrown.
        ''' </summary>
        Friend Function ReportHeader(titleText As String) As CloudStreet.Reporting.Models.HeaderProperties
            Dim cacheItem = APSV.DataLayer.Config.Get
            If Not cacheItem.Success Then
                Throw New CacheItemException(cacheItem)
            ElseIf Not cacheItem.IsSingleRow Then
                Throw New CacheItemException(cacheItem, True)
            End If

            ' Only row 0 is read, and the single-row check above guarantees it exists. The left
            ' column is 240 wide here against 200 in MireLiaHeader.
            Dim retVal = New CloudStreet.Reporting.Models.HeaderProperties With {
                .Logo = APSV.ReportImage,
                .TitleText = titleText,
                .TitleFontSize = 13,
                .LeftText = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPORTADDRESSTEXT),
                .LeftFontSize = 9,
                .LeftColumnWidth = 240,
                .RightText = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPORTCONTACTTEXT),
                .RightFontSize = 9,
                .LogoScaleFactor = REPORT_IMAGE_SCALE
            }
            Return retVal
        End Function

    End Module

End Namespace
