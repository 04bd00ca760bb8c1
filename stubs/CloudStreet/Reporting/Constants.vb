' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Namespace CloudStreet.Reporting.Constants

    Public Enum PageTypes
        A4_Portrait
        A4_Landscape
    End Enum

    ''' <summary>
    ''' Space left below a section.
    ''' </summary>
    Public Enum SpacerType
        None
        Thin
        Normal
        Medium
        High
    End Enum

    Public Enum AlignmentH
        Left
        Center
        Right
    End Enum

    ''' <summary>
    ''' Lines drawn above and below each record of a list section.
    ''' </summary>
    Public Enum BorderType
        None
        Solid
        TopLeftRightBottom
    End Enum

    ''' <summary>
    ''' Lines drawn round text sections and grid cells.
    ''' </summary>
    Public Enum AbstractBorderType
        None_
        Grid
        TopLeftRightBorders
    End Enum

    Public Enum ColumnType
        [String]
        Text
        LongString
        [Boolean]
        NumberInteger
    End Enum

    Public Enum ColumnSummaryType
        None
    End Enum

    Public Enum ListSubTypes
        None
        GridLines_Horizontal
    End Enum

End Namespace
