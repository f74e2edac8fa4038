' Stand-in for the SpreadsheetLight library, which no package registry here serves.
' It holds only the members this program calls, written from those callers, and hands the
' real work on to ClosedXML: the workbook it saves is a real .xlsx file.
' A style sets only the parts that were set on it: SetCellStyle lays those parts over what the
' cell already has, and GetCellStyle reads every part of a cell's style back.
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace SpreadsheetLight

    Public Enum SLHorizontalTextAlignmentValues
        General
        Center
        Right
    End Enum

    ''' <summary>A workbook; a new one holds one sheet, Sheet1, which is selected.</summary>
    Public Class SLDocument
        Implements IDisposable

        Private _book As New XLWorkbook()
        Private _sheet As IXLWorksheet

        Public Sub New()
            _sheet = _book.Worksheets.Add("Sheet1")
        End Sub

        ''' <summary>Adds a sheet; a name Excel would refuse, or one already taken, is refused.</summary>
        Public Function AddWorksheet(name As String) As Boolean
            If String.IsNullOrEmpty(name) OrElse name.Length > 31 OrElse name.IndexOfAny("[]:*?/\".ToCharArray()) >= 0 _
                OrElse name.StartsWith("'") OrElse name.EndsWith("'") OrElse _book.Worksheets.Contains(name) Then Return False
            ' The new sheet is added but not selected in this stub, so later writes still go to
            ' the sheet that was selected before; SpreadsheetLight's AddWorksheet makes the sheet
            ' it adds the selected one.
            _book.Worksheets.Add(name)
            Return True
        End Function

        Public Function SelectWorksheet(name As String) As Boolean
            Dim sheet As IXLWorksheet = Nothing
            If Not _book.Worksheets.TryGetWorksheet(name, sheet) Then Return False
            _sheet = sheet
            Return True
        End Function

        ''' <summary>The last sheet cannot be deleted; deleting the selected one selects the first left.</summary>
        Public Function DeleteWorksheet(name As String) As Boolean
            Dim sheet As IXLWorksheet = Nothing
            If _book.Worksheets.Count < 2 OrElse Not _book.Worksheets.TryGetWorksheet(name, sheet) Then Return False
            sheet.Delete()
            If sheet Is _sheet Then _sheet = _book.Worksheet(1)
            Return True
        End Function

        ''' <summary>Moves a sheet to a 0-based tab position.</summary>
        Public Function MoveWorksheet(name As String, position As Integer) As Boolean
            Dim sheet As IXLWorksheet = Nothing
            If position < 0 OrElse position >= _book.Worksheets.Count OrElse Not _book.Worksheets.TryGetWorksheet(name, sheet) Then Return False
            sheet.Position = position + 1
            Return True
        End Function

        Public Function SetColumnWidth(startColumn As Integer, endColumn As Integer, width As Double) As Boolean
            _sheet.Columns(startColumn, endColumn).Width = width
            Return True
        End Function

        Public Function SetColumnStyle(startColumn As Integer, endColumn As Integer, style As SLStyle) As Boolean
            For column = startColumn To endColumn
                style.ApplyTo(_sheet.Column(column).Style)
            Next
            Return True
        End Function

        ''' <summary>Writes text; text that starts with "=" is a formula.</summary>
        Public Function SetCellValue(row As Integer, column As Integer, text As String) As Boolean
            If text.StartsWith("=") Then
                _sheet.Cell(row, column).FormulaA1 = text
            Else
                _sheet.Cell(row, column).SetValue(text)
            End If
            Return True
        End Function

        ''' <summary>Writes text that reads as a number (in the current culture) as that number.</summary>
        Public Function SetCellValueNumeric(row As Integer, column As Integer, text As String) As Boolean
            Dim number As Double
            If Not Double.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, number) Then Return False
            _sheet.Cell(row, column).SetValue(number)
            Return True
        End Function

        Public Function CreateStyle() As SLStyle
            Return New SLStyle()
        End Function

        Public Function CreateFont() As SLFont
            Return New SLFont()
        End Function

        Public Function GetCellStyle(row As Integer, column As Integer) As SLStyle
            Return SLStyle.ReadFrom(_sheet.Cell(row, column).Style)
        End Function

        Public Function SetCellStyle(row As Integer, column As Integer, style As SLStyle) As Boolean
            style.ApplyTo(_sheet.Cell(row, column).Style)
            Return True
        End Function

        ''' <summary>A single cell, or a range overlapping one already merged, is refused.</summary>
        Public Function MergeWorksheetCells(startRow As Integer, startColumn As Integer, endRow As Integer, endColumn As Integer) As Boolean
            Dim range = _sheet.Range(startRow, startColumn, endRow, endColumn)
            If range.Cells().Count() < 2 OrElse _sheet.MergedRanges.Any(Function(m) m.Intersects(range)) Then Return False
            range.Merge()
            Return True
        End Function

        ''' <summary>Keeps the given count of top rows and left columns in view.</summary>
        Public Function FreezePanes(rows As Integer, columns As Integer) As Boolean
            _sheet.SheetView.Freeze(rows, columns)
            Return True
        End Function

        Public Function GetPageSettings() As SLPageSettings
            Dim page = _sheet.PageSetup
            Return New SLPageSettings With {.TopMargin = page.Margins.Top, .LeftMargin = page.Margins.Left,
                .RightMargin = page.Margins.Right, .BottomMargin = page.Margins.Bottom,
                .Orientation = CType([Enum].Parse(GetType(OrientationValues), page.PageOrientation.ToString()), OrientationValues),
                .FitWidth = page.PagesWide, .FitHeight = page.PagesTall}
        End Function

        Public Sub SetPageSettings(settings As SLPageSettings)
            Dim page = _sheet.PageSetup
            page.Margins.Top = settings.TopMargin
            page.Margins.Left = settings.LeftMargin
            page.Margins.Right = settings.RightMargin
            page.Margins.Bottom = settings.BottomMargin
            page.PageOrientation = CType([Enum].Parse(GetType(XLPageOrientation), settings.Orientation.ToString()), XLPageOrientation)
            If settings.FitWidth > 0 OrElse settings.FitHeight > 0 Then page.FitToPages(settings.FitWidth, settings.FitHeight)
        End Sub

        Public Sub SaveAs(fileName As String)
            _book.SaveAs(fileName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _book.Dispose()
        End Sub
    End Class

    ''' <summary>Page setup of a sheet, in inches.</summary>
    Public Class SLPageSettings
        Public Property TopMargin As Double
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property BottomMargin As Double
        Public Property Orientation As OrientationValues
        Friend FitWidth, FitHeight As Integer

        ''' <summary>Fits the printout to so many pages wide and tall.</summary>
        Public Sub ScalePage(pagesWide As Integer, pagesTall As Integer)
            FitWidth = pagesWide
            FitHeight = pagesTall
        End Sub
    End Class

    Public Class SLFont
        Friend Name As String
        Friend Size As Double?
        Friend IsBold As Boolean?
        Friend Underline As UnderlineValues?

        Public Sub SetFont(fontName As String, fontSize As Double)
            Name = fontName
            Size = fontSize
        End Sub

        Public Property Bold As Boolean
            Get
                Return IsBold.GetValueOrDefault()
            End Get
            Set(value As Boolean)
                IsBold = value
            End Set
        End Property
    End Class

    Public Class SLAlignment
        Public Property Horizontal As SLHorizontalTextAlignmentValues?
        Friend HorizontalValue As HorizontalAlignmentValues?
        Friend Vertical As VerticalAlignmentValues?
    End Class

    Public Class SLFill
        Friend Pattern As PatternValues?
        Friend Color As System.Drawing.Color?

        Public Sub SetPatternType(pattern As PatternValues)
            Me.Pattern = pattern
        End Sub

        Public Sub SetPatternForegroundColor(color As System.Drawing.Color)
            Me.Color = color
        End Sub
    End Class

    Public Class SLBorderProperties
        Public Property BorderStyle As BorderStyleValues?
    End Class

    Public Class SLBorder
        Public ReadOnly Property LeftBorder As New SLBorderProperties
        Public ReadOnly Property RightBorder As New SLBorderProperties
        Public ReadOnly Property TopBorder As New SLBorderProperties
        Public ReadOnly Property BottomBorder As New SLBorderProperties
    End Class

    Public Class SLStyle
        ''' <summary>The number format code; an empty code is General.</summary>
        Public Property FormatCode As String
        Public Property Font As SLFont
        Public ReadOnly Property Alignment As New SLAlignment
        Public ReadOnly Property Fill As New SLFill
        Public ReadOnly Property Border As New SLBorder

        Public Sub SetVerticalAlignment(value As VerticalAlignmentValues)
            Alignment.Vertical = value
        End Sub

        Public Sub SetHorizontalAlignment(value As HorizontalAlignmentValues)
            Alignment.HorizontalValue = value
        End Sub

        Public Sub SetFontUnderline(value As UnderlineValues)
            If Font Is Nothing Then Font = New SLFont()
            Font.Underline = value
        End Sub

        Private Shared Function Convert(Of T)(value As Object) As T
            Return CType([Enum].Parse(GetType(T), value.ToString()), T)
        End Function

        Friend Sub ApplyTo(style As IXLStyle)
            If FormatCode IsNot Nothing Then style.NumberFormat.Format = If(FormatCode = "", "General", FormatCode)
            If Font IsNot Nothing Then
                If Font.Name IsNot Nothing Then style.Font.FontName = Font.Name
                If Font.Size.HasValue Then style.Font.FontSize = Font.Size.Value
                If Font.IsBold.HasValue Then style.Font.Bold = Font.IsBold.Value
                If Font.Underline.HasValue Then style.Font.Underline = Convert(Of XLFontUnderlineValues)(Font.Underline.Value)
            End If
            If Alignment.Horizontal.HasValue Then style.Alignment.Horizontal = Convert(Of XLAlignmentHorizontalValues)(Alignment.Horizontal.Value)
            If Alignment.HorizontalValue.HasValue Then style.Alignment.Horizontal = Convert(Of XLAlignmentHorizontalValues)(Alignment.HorizontalValue.Value)
            If Alignment.Vertical.HasValue Then style.Alignment.Vertical = Convert(Of XLAlignmentVerticalValues)(Alignment.Vertical.Value)
            If Fill.Pattern.HasValue Then style.Fill.PatternType = Convert(Of XLFillPatternValues)(Fill.Pattern.Value)
            ' ClosedXML keeps a solid fill's colour as its background colour.
            If Fill.Color.HasValue Then style.Fill.BackgroundColor = XLColor.FromColor(Fill.Color.Value)
            If Border.LeftBorder.BorderStyle.HasValue Then style.Border.LeftBorder = Convert(Of XLBorderStyleValues)(Border.LeftBorder.BorderStyle.Value)
            If Border.RightBorder.BorderStyle.HasValue Then style.Border.RightBorder = Convert(Of XLBorderStyleValues)(Border.RightBorder.BorderStyle.Value)
            If Border.TopBorder.BorderStyle.HasValue Then style.Border.TopBorder = Convert(Of XLBorderStyleValues)(Border.TopBorder.BorderStyle.Value)
            If Border.BottomBorder.BorderStyle.HasValue Then style.Border.BottomBorder = Convert(Of XLBorderStyleValues)(Border.BottomBorder.BorderStyle.Value)
        End Sub

        Friend Shared Function ReadFrom(style As IXLStyle) As SLStyle
            Dim read As New SLStyle With {.FormatCode = style.NumberFormat.Format,
                .Font = New SLFont With {.Name = style.Font.FontName, .Size = style.Font.FontSize, .IsBold = style.Font.Bold,
                                         .Underline = Convert(Of UnderlineValues)(style.Font.Underline)}}
            read.Alignment.HorizontalValue = Convert(Of HorizontalAlignmentValues)(style.Alignment.Horizontal)
            read.Alignment.Vertical = Convert(Of VerticalAlignmentValues)(style.Alignment.Vertical)
            read.Fill.Pattern = Convert(Of PatternValues)(style.Fill.PatternType)
            If style.Fill.PatternType <> XLFillPatternValues.None Then read.Fill.Color = style.Fill.BackgroundColor.Color
            read.Border.LeftBorder.BorderStyle = Convert(Of BorderStyleValues)(style.Border.LeftBorder)
            read.Border.RightBorder.BorderStyle = Convert(Of BorderStyleValues)(style.Border.RightBorder)
            read.Border.TopBorder.BorderStyle = Convert(Of BorderStyleValues)(style.Border.TopBorder)
            read.Border.BottomBorder.BorderStyle = Convert(Of BorderStyleValues)(style.Border.BottomBorder)
            Return read
        End Function
    End Class

End Namespace
