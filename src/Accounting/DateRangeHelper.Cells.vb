' Renders labelled cells, underlines and borders for a grid of 1-based columns and rows, either by
' drawing onto a graphics canvas or by writing values and styles into a spreadsheet workbook. Each
' method branches on Options.Mode and does nothing for other modes. On screen, a grid position
' becomes a rectangle in canvas units by multiplying by CellSize. In the spreadsheet, the same
' position is passed straight through as a row and column. Options and CellSize must be set before
' any of these methods is called, and BaseFont supplies the font family and base size for both
' outputs.
Imports SpreadsheetLight

Namespace Accounting
Partial Module DateRangeHelper

    ''' <summary>
    ''' Shared by every drawing method: its Mode picks the output, Canvas receives screen drawing
    ''' and Workbook receives spreadsheet output.
    ''' </summary>
    Friend Options As ExportContext

    ''' <summary>
    ''' Base for text sizes: Normal uses its size of 9 and Large uses 1.3 times that, 11.7.
    ''' </summary>
    Friend BaseFont As New Font("Segoe UI", 9)
    ''' <summary>
    ''' Excel number format with thousands separators and two decimals, negatives in parentheses;
    ''' used for Text and Amount cells in spreadsheet mode.
    ''' </summary>
    Friend DefaultFormatCode As String = "#,##0.00;(#,##0.00)"
    ''' <summary>The portfolio file version that ProjectFile writes and reads back.</summary>
    Friend Const CurrentFileVersion As Single = 2
    Friend Const Caption As String = "Lease Accounting"
    ''' <summary>Top of the hovered schedule row; -100 means none.</summary>
    Friend HoverRowTop As Single = -100
    ''' <summary>
    ''' One grid cell in canvas units; cell (column c, row r) starts at ((c-1)*Width, (r-1)*Height).
    ''' </summary>
    Friend CellSize As SizeF

#If Not ver = "0" Then

    ''' <summary>
    ''' Writes one text value across a block of cells. Screen mode draws it centred vertically in
    ''' the block. Spreadsheet mode stores it in the top-left cell only and styles every cell in the
    ''' block.
    ''' </summary>
    Friend Sub DrawCellText(colFrom As Integer, colTo As Integer, rowFrom As Integer, rowTo As Integer,
                            text As String, alignment As CellAlignment,
                            textSize As CellBorder, bold As CellFill,
                            shaded As Choice, dataType As CellDataType)

        ' Only Normal and Large set a size, so textSize must be one of them; any other value leaves
        ' fsize at zero, which the Font constructor rejects.
        Dim fsize As Single
        Select Case textSize
            Case CellBorder.Normal
                fsize = BaseFont.Size
            Case CellBorder.Large
                fsize = BaseFont.Size * 1.3
        End Select

        Dim fnt As Font
        ' Any nonzero value makes the text bold, in both output modes.
        If bold Then
            fnt = New Font(BaseFont.FontFamily, fsize, FontStyle.Bold)
        Else
            fnt = New Font(BaseFont.FontFamily, fsize)
        End If

        ' Both branches end by disposing fnt below, so the font never outlives the call.
        Select Case Options.Mode
            Case OutputMode.Screen

                Dim textAlignment As StringAlignment
                ' Center and CenterAcross both centre the text.
                Select Case alignment
                    Case CellAlignment.None
                        textAlignment = StringAlignment.Near
                    Case CellAlignment.Center
                        textAlignment = StringAlignment.Center
                    Case CellAlignment.Right
                        textAlignment = StringAlignment.Far
                    Case CellAlignment.CenterAcross
                        textAlignment = StringAlignment.Center
                End Select
                Dim rect As RectangleF
                ' With CellSize 100 by 20, columns 2 to 3 of row 4 give X 100, Y 60, width 200,
                ' height 20.
                rect.X = (colFrom - 1) * CellSize.Width
                rect.Y = (rowFrom - 1) * CellSize.Height
                rect.Height = (rowTo - rowFrom + 1) * CellSize.Height
                rect.Width = (colTo - colFrom + 1) * CellSize.Width
                Dim strfrmt As New StringFormat()
                ' Trailing spaces count toward the measured width, so right-aligned text that ends
                ' in spaces keeps that gap from the edge.
                strfrmt.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
                With strfrmt
                    .Alignment = textAlignment
                    .LineAlignment = StringAlignment.Center
                End With

                If shaded Then
                    ' The grey fill is inset 20 units at each side, the same inset DrawCellBorders
                    ' uses for its box.
                    Dim shadeRect As RectangleF = rect
                    With shadeRect
                        .X += 20
                        .Width -= 40
                    End With

                    Options.Canvas.FillRectangle(Brushes.LightGray, shadeRect)
                End If

                ' Text and Scheduled leave the text as passed, because VB Case blocks do not fall
                ' through. The other types parse the text with CDate or CDec, which throw if it
                ' does not parse, and reformat it with a string-table pattern.
                Select Case dataType
                    Case CellDataType.Text
                    Case CellDataType.Date
                        Dim value As Date = CDate(text)
                        text = value.ToShortDateString & Accounting.StringTable.ReadString(5315)
                    Case CellDataType.Scheduled
                    Case CellDataType.Paused
                        Dim value As Decimal = CDec(text)
                        text = value.ToString(Accounting.StringTable.ReadString(8998))
                    Case CellDataType.Rate
                        Dim value As Decimal = CDec(text)
                        text = value.ToString(Accounting.StringTable.ReadString(9011))
                    Case CellDataType.Amount
                        Dim value As Decimal = CDec(text)
                        text = value.ToString(Accounting.StringTable.ReadString(9030))
                    Case CellDataType.Failed
                        Dim value As Decimal = CDec(text)
                        text = value.ToString(Accounting.StringTable.ReadString(6909))
                End Select

                ' A layout rectangle makes DrawString wrap and clip the text inside the block.
                Options.Canvas.DrawString(text, fnt, Brushes.Black, rect, strfrmt)
                strfrmt.Dispose()

            Case OutputMode.Spreadsheet

                Dim sf_halign As SLHorizontalTextAlignmentValues
                Select Case alignment
                    Case CellAlignment.None
                        sf_halign = SLHorizontalTextAlignmentValues.General
                    Case CellAlignment.Center
                        sf_halign = SLHorizontalTextAlignmentValues.Center
                    Case CellAlignment.Right
                        sf_halign = SLHorizontalTextAlignmentValues.Right
                    Case CellAlignment.CenterAcross
                        sf_halign = SLHorizontalTextAlignmentValues.Center
                End Select

                ' An empty format code stays only for Scheduled and Failed, and either one sends
                ' the text down the plain string path below.
                Dim sf_textFormat As String = ""

                Select Case dataType

                    Case CellDataType.Text
                        sf_textFormat = DefaultFormatCode
                    Case CellDataType.Date
                        sf_textFormat = Accounting.StringTable.ReadString(8981)
                    Case CellDataType.Scheduled
                    Case CellDataType.Paused
                        sf_textFormat = Accounting.StringTable.ReadString(8998)
                    Case CellDataType.Rate
                        sf_textFormat = Accounting.StringTable.ReadString(9011)
                    Case CellDataType.Amount
                        sf_textFormat = DefaultFormatCode
                    Case CellDataType.Failed
                        sf_textFormat = ""
                End Select

                ' Text is stored as a number only when it parses and a format code was chosen;
                ' otherwise it goes in as a string.
                If IsNumeric(text) AndAlso sf_textFormat <> "" Then
                    Options.Workbook.SetCellValueNumeric(rowFrom, colFrom, text)
                Else
                    Options.Workbook.SetCellValue(rowFrom, colFrom, text)
                End If

                ' Each cell in the block gets its own new style with the same font, alignment,
                ' format code and fill, so the whole block looks uniform even though only the
                ' top-left cell holds the value.
                For i As Integer = rowFrom To rowTo
                    For j As Integer = colFrom To colTo
                        Dim cellStyle As SLStyle = Options.Workbook.CreateStyle()
                        With cellStyle
                            Dim oFont As SLFont = Options.Workbook.CreateFont()
                            With oFont
                                ' fnt.Size already includes the Large factor, so the sheet font
                                ' matches the screen size.
                                .SetFont(BaseFont.Name, fnt.Size)
                                .Bold = CBool(bold)
                            End With
                            .Font = oFont

                            .Alignment.Horizontal = sf_halign
                            .FormatCode = sf_textFormat
                            If shaded Then
                                .Fill.SetPatternType(DocumentFormat.OpenXml.Spreadsheet.PatternValues.Solid)
                                .Fill.SetPatternForegroundColor(Color.LightGray)
                            End If

                            Options.Workbook.SetCellStyle(i, j, cellStyle)
                        End With
                    Next
                Next

                ' Only blocks wider than one column with Center or CenterAcross alignment are
                ' merged; a one-column block spanning several rows stays unmerged.
                If colFrom <> colTo And sf_halign = SLHorizontalTextAlignmentValues.Center Then
                    Options.Workbook.MergeWorksheetCells(rowFrom, colFrom, rowTo, colTo)
                    Dim mergedStyle As SLStyle = Options.Workbook.CreateStyle()
                    With mergedStyle
                        .SetVerticalAlignment(DocumentFormat.OpenXml.Spreadsheet.VerticalAlignmentValues.Center)
                        .SetHorizontalAlignment(DocumentFormat.OpenXml.Spreadsheet.HorizontalAlignmentValues.CenterContinuous)
                    End With
                    ' The top-left cell of the merge then gets vertical centring and
                    ' centre-continuous alignment.
                    Options.Workbook.SetCellStyle(rowFrom, colFrom, mergedStyle)
                End If

        End Select
        fnt.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a single or double accounting-style underline under a run of columns in one row.
    ''' </summary>
    Friend Sub UnderlineRange(colFrom As Integer, colTo As Integer, row As Integer, doubleLine As Boolean)

        Select Case Options.Mode
            Case OutputMode.Screen
                ' With a cell height of 100: inset = 30, lineGap = 11, lineOffset = 7.5.
                Dim inset As Single = CellSize.Height * 0.3
                Dim lineGap As Single = CellSize.Height * 0.11
                Dim lineOffset As Single = CellSize.Height * 0.075
                Dim p1, p2 As PointF
                p1.X = ((colFrom - 1) * CellSize.Width) + inset
                ' The line is inset at both ends. With width 100, columns 2 to 3 run from
                ' 130 to 270.
                p2.X = (p1.X - inset) + ((colTo - colFrom + 1) * CellSize.Width) - inset
                If doubleLine Then
                    ' The row number is 1-based, so row times height is the row's bottom edge. The
                    ' first line sits lineOffset above it, and the second sits lineGap below the first.
                    p1.Y = (row) * (CellSize.Height) - lineOffset
                    p2.Y = p1.Y
                    Options.Canvas.DrawLine(Pens.Black, p1, p2)
                    ' The second line sits lineGap lower. With a cell height of 100 and row 1, the
                    ' lines fall at 92.5 and 103.5, so the second line runs into the next row.
                    p1.Y = p1.Y + lineGap
                    p2.Y = p1.Y
                    Options.Canvas.DrawLine(Pens.Black, p1, p2)

                Else
                    p1.Y = (row) * (CellSize.Height) - lineOffset
                    p2.Y = p1.Y
                    Options.Canvas.DrawLine(Pens.Black, p1, p2)
                End If

            Case OutputMode.Spreadsheet
                ' Each cell's current style is read back and only its underline is changed, so the
                ' font, fill and format already set on the cell are carried along.
                For j As Integer = colFrom To colTo
                    If Not doubleLine Then
                        Dim stl As SLStyle = Options.Workbook.GetCellStyle(row, j)
                        stl.SetFontUnderline(DocumentFormat.OpenXml.Spreadsheet.UnderlineValues.SingleAccounting)
                        Options.Workbook.SetCellStyle(row, j, stl)
                    Else
                        If doubleLine Then
                            Dim stl As SLStyle = Options.Workbook.GetCellStyle(row, j)
                            stl.SetFontUnderline(DocumentFormat.OpenXml.Spreadsheet.UnderlineValues.DoubleAccounting)
                            Options.Workbook.SetCellStyle(row, j, stl)
                        End If
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Draws a box around a block of cells, or only its right edge when rightOnly is set.
    ''' </summary>
    Friend Sub DrawCellBorders(colFrom As Integer, colTo As Integer, rowFrom As Integer, rowTo As Integer, rightOnly As Boolean)

        Select Case Options.Mode

            Case OutputMode.Screen
                If rightOnly Then
                    Dim p1, p2 As PointF
                    ' The right edge sits one unit inside the block. With width 100 and colTo 3 it
                    ' is x = 299, running from the top of rowFrom to the bottom of rowTo.
                    p1.X = (CellSize.Width * (colTo)) - 1
                    p1.Y = CellSize.Height * (rowFrom - 1)
                    p2.X = p1.X
                    p2.Y = (CellSize.Height * (rowTo))
                    Options.Canvas.DrawLine(Pens.Black, p1, p2)

                Else
                    ' Rectangle holds integers, so the computed Single values are rounded to whole
                    ' units on assignment.
                    Dim box As Rectangle
                    ' The box is inset 20 units at each side, matching the shaded area drawn by
                    ' DrawCellText.
                    box.X = ((colFrom - 1) * CellSize.Width) + 20
                    box.Y = (rowFrom - 1) * (CellSize.Height)
                    box.Height = (rowTo - rowFrom + 1) * (CellSize.Height)
                    box.Width = ((colTo - colFrom + 1) * CellSize.Width) - 40
                    Options.Canvas.DrawRectangle(Pens.Black, box)

                End If

            Case OutputMode.Spreadsheet
                ' Each of the four styles sets a thin line on one side only, and each style is
                ' applied to the cells along that edge of the block.
                Dim styleBorderRight As SLStyle = Options.Workbook.CreateStyle()
                styleBorderRight.Border.RightBorder.BorderStyle = DocumentFormat.OpenXml.Spreadsheet.BorderStyleValues.Thin
                Dim styleBorderLeft As SLStyle = Options.Workbook.CreateStyle()
                styleBorderLeft.Border.LeftBorder.BorderStyle = DocumentFormat.OpenXml.Spreadsheet.BorderStyleValues.Thin
                Dim styleBorderTop As SLStyle = Options.Workbook.CreateStyle()
                styleBorderTop.Border.TopBorder.BorderStyle = DocumentFormat.OpenXml.Spreadsheet.BorderStyleValues.Thin
                Dim styleBorderBottom As SLStyle = Options.Workbook.CreateStyle()
                styleBorderBottom.Border.BottomBorder.BorderStyle = DocumentFormat.OpenXml.Spreadsheet.BorderStyleValues.Thin
                For i As Integer = rowFrom To rowTo
                    ' The right edge is styled in both cases. With rightOnly False, the left, top
                    ' and bottom edges follow in that order, so corner cells receive more than one
                    ' of these calls.
                    Options.Workbook.SetCellStyle(i, colTo, styleBorderRight)
                Next
                If rightOnly = False Then
                    For i As Integer = rowFrom To rowTo
                        Options.Workbook.SetCellStyle(i, colFrom, styleBorderLeft)
                    Next
                    For j As Integer = colFrom To colTo
                        Options.Workbook.SetCellStyle(rowFrom, j, styleBorderTop)
                    Next
                    For j As Integer = colFrom To colTo
                        Options.Workbook.SetCellStyle(rowTo, j, styleBorderBottom)
                    Next
                End If

        End Select

    End Sub

#End If

End Module
End Namespace
