' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports CloudStreet.Reporting.Constants

Namespace CloudStreet.Reporting.Sections

#Region " text section "

    ''' <summary>
    ''' One block of text (CloudStreetReport.AddTextSection).
    ''' </summary>
    Friend Class TextSection
        Friend Text As String
        Friend Alignment As AlignmentH
        Friend Border As AbstractBorderType
        Friend Bold As Boolean
        Friend Underline As Boolean
        Friend Foreground As Color?
        Friend Background As Color?
        Friend DoNotMarkForIndex As Boolean
    End Class

#End Region

#Region " list section "

    ''' <summary>
    ''' Lays out each record (the given row, else each row of the table, else one record of static
    ''' texts) in columns of label/value items.
    ''' </summary>
    Public Class ListSection
        Friend ReadOnly Records As New List(Of DataRow)
        Friend ReadOnly Columns As New List(Of ListSectionColumn)
        Friend ReadOnly RecordHeight As Integer
        Friend ReadOnly FontSize As Double
        Friend ReadOnly BorderTop As BorderType
        Friend ReadOnly BorderBottom As BorderType

        Public Sub New(pageType As PageTypes,
                       Optional dt As DataTable = Nothing,
                       Optional dr As DataRow = Nothing,
                       Optional recordHeight As Integer = 0,
                       Optional showBorder As Boolean = False,
                       Optional showDataHeadings As Boolean = False,
                       Optional fontSizeH As Double = 8,
                       Optional borderTop As BorderType = BorderType.None,
                       Optional borderBottom As BorderType = BorderType.None)
            If dr IsNot Nothing Then
                Records.Add(dr)
            ElseIf dt IsNot Nothing Then
                Records.AddRange(dt.Rows.Cast(Of DataRow))
            Else
                Records.Add(Nothing)
            End If
            Me.RecordHeight = recordHeight
            Me.FontSize = If(fontSizeH > 0, fontSizeH, 8)
            Me.BorderTop = borderTop
            Me.BorderBottom = borderBottom
        End Sub

        ''' <summary>
        ''' A column: label width, value width (Nothing = a share of what the fixed columns leave),
        ''' right margin and left padding.
        ''' </summary>
        Public Function NewColumn(Optional width As Integer = 100,
                                  Optional width_value As Integer? = Nothing,
                                  Optional marginR As Integer = 0,
                                  Optional paddingL As Integer = 0,
                                  Optional fontSize As Double? = Nothing,
                                  Optional foreColour As Color? = Nothing,
                                  Optional backColour As Color? = Nothing) As ListSectionColumn
            Dim ret As New ListSectionColumn With {.Width = width, .WidthValue = width_value, .MarginR = marginR, .PaddingL = paddingL}
            Columns.Add(ret)
            Return ret
        End Function
    End Class

    Public Class ListSectionColumn
        Friend Width As Integer
        Friend WidthValue As Integer?
        Friend MarginR As Integer
        Friend PaddingL As Integer
        Friend ReadOnly Items As New List(Of ListSectionItem)

        ''' <summary>
        ''' A label and the value of fieldName (or staticText). lines is the least number of lines the
        ''' item takes; lineBreak puts the value on its own line below the label, aligned as it says.
        ''' </summary>
        Public Sub AddItem(label As String,
                           Optional fieldName As String = Nothing,
                           Optional staticText As String = Nothing,
                           Optional fontSize As Double? = Nothing,
                           Optional ItemFormat As String = Nothing,
                           Optional foreColour As Color? = Nothing,
                           Optional lines As Integer = 1,
                           Optional alignmentLabel As AlignmentH = AlignmentH.Left,
                           Optional alignmentValue As AlignmentH = AlignmentH.Left,
                           Optional bold As Boolean = False,
                           Optional underline As Boolean = False,
                           Optional boldLabel As Boolean = False,
                           Optional italic As Boolean = False,
                           Optional lineBreak As AlignmentH? = Nothing,
                           Optional backColour As Color? = Nothing,
                           Optional labelForeColour As Color? = Nothing,
                           Optional MergeColumns As Integer = 1,
                           Optional showIfZero As Boolean = True,
                           Optional fixedWidthColumn As Boolean = False,
                           Optional LabelColSpan As Integer = 1)
            Items.Add(New ListSectionItem With {.Label = label, .FieldName = fieldName, .StaticText = staticText,
                .ItemFormat = ItemFormat, .Lines = lines, .Bold = bold, .BoldLabel = boldLabel, .Italic = italic,
                .LineBreak = lineBreak, .ShowIfZero = showIfZero, .FixedWidthColumn = fixedWidthColumn})
        End Sub
    End Class

    Friend Class ListSectionItem
        Friend Label, FieldName, StaticText, ItemFormat As String
        Friend Lines As Integer
        Friend LineBreak As AlignmentH?
        Friend Bold, BoldLabel, Italic, ShowIfZero, FixedWidthColumn As Boolean
    End Class

#End Region

#Region " grid section "

    ''' <summary>
    ''' A table of the given data: typed, formatted, aligned columns, and borders by borderType and SubType.
    ''' </summary>
    Public Class GridSection
        Friend ReadOnly Data As DataTable
        Friend ReadOnly Columns As New List(Of GridSectionColumn)
        Friend ReadOnly DetailColumns As New List(Of GridSectionColumn)
        Friend ReadOnly Border As AbstractBorderType
        Friend ReadOnly HideHeader As Boolean
        Friend ReadOnly FontSize As Double
        Friend ReadOnly SubType As ListSubTypes

        Public Sub New(pageType As PageTypes,
                       dt As DataTable,
                       Optional borderType As AbstractBorderType = AbstractBorderType.None_,
                       Optional hideHeader As Boolean = False,
                       Optional fontsizePoint As Double = 8,
                       Optional alternateRowShading As Boolean = False,
                       Optional headerBackColour As Color? = Nothing,
                       Optional GrandTotalAtTop As Boolean = False,
                       Optional showRowCount As Boolean = False,
                       Optional SummaryCaption As String = "Total",
                       Optional headerFontSize As Double? = Nothing,
                       Optional headerForeColour As Color? = Nothing,
                       Optional rowBackColour As Color? = Nothing,
                       Optional boldRows As Boolean = False,
                       Optional SubType As ListSubTypes = ListSubTypes.None,
                       Optional italicRows As Boolean = False,
                       Optional pageBreakBefore As Boolean = False)
            Data = dt
            Border = borderType
            Me.HideHeader = hideHeader
            FontSize = If(fontsizePoint > 0, fontsizePoint, 8)
            Me.SubType = SubType
        End Sub

        ''' <summary>
        ''' A data column. Width 0 takes a share of the width the sized columns leave; when the
        ''' sized columns are wider than the page, all are scaled down to fit.
        ''' </summary>
        Public Sub AddColumn(fieldName As String,
                             Optional columnType As ColumnType = ColumnType.Text,
                             Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                             Optional alignmentCell As AlignmentH = AlignmentH.Left,
                             Optional Caption As String = Nothing,
                             Optional border As String = Nothing,
                             Optional alignmentHeader As AlignmentH? = Nothing,
                             Optional Width As Integer = 0,
                             Optional foreColour As Color? = Nothing,
                             Optional backColour As Color? = Nothing,
                             Optional ItemFormat As String = Nothing,
                             Optional bold As Boolean = False,
                             Optional italic As Boolean = False,
                             Optional hideZero As Boolean = False,
                             Optional summaryFormat As String = Nothing,
                             Optional headerFontSize As Double? = Nothing,
                             Optional fontSize As Double? = Nothing,
                             Optional nullText As String = Nothing,
                             Optional headerForeColour As Color? = Nothing,
                             Optional noWrap As Boolean = False,
                             Optional excludeFromExcel As Boolean = False,
                             Optional boldSummary As Boolean = False)
            Columns.Add(New GridSectionColumn With {.FieldName = fieldName, .ColumnType = columnType, .AlignmentCell = alignmentCell,
                .Caption = If(Caption, fieldName), .AlignmentHeader = If(alignmentHeader, alignmentCell), .Width = Width,
                .ItemFormat = ItemFormat, .NullText = nullText})
        End Sub

        ''' <summary>
        ''' An empty column with a heading, left to be filled in by hand.
        ''' </summary>
        Public Sub AddBlankColumn(width As Integer, caption As String)
            AddColumn(Nothing, Caption:=caption, Width:=width)
        End Sub

        ''' <summary>
        ''' A column with the same text in each row and no heading.
        ''' </summary>
        Public Sub AddStaticTextColumn(width As Integer, text As String)
            AddColumn(Nothing, Caption:="", Width:=width, nullText:=text)
        End Sub

        ''' <summary>
        ''' A full-width line under each row: the caption and the field's value.
        ''' </summary>
        Public Sub AddDetailColumn(columnType As ColumnType, fieldName As String,
                                   Optional Caption As String = Nothing,
                                   Optional ItemWordWrap As Boolean = True)
            DetailColumns.Add(New GridSectionColumn With {.ColumnType = columnType, .FieldName = fieldName, .Caption = If(Caption, "")})
        End Sub
    End Class

    Friend Class GridSectionColumn
        Friend FieldName, Caption, ItemFormat, NullText As String
        Friend ColumnType As ColumnType
        Friend AlignmentCell, AlignmentHeader As AlignmentH
        Friend Width As Integer

        ''' <summary>
        ''' The cell's value in a row: Nothing for a column with no field.
        ''' </summary>
        Friend Function Value(dr As DataRow) As Object
            Return If(FieldName Is Nothing OrElse dr Is Nothing, Nothing, dr(FieldName))
        End Function

        Friend Function Text(dr As DataRow) As String
            Dim v = Value(dr)
            If v Is Nothing OrElse IsDBNull(v) Then Return If(NullText, "")
            Return ReportFormat.FormatValue(v, ItemFormat)
        End Function
    End Class

#End Region

End Namespace
