' STAND-IN for Excel's interop assembly (Microsoft.Office.Interop.Excel), which is not served and
' whose host program, Excel, does not run here. It defines only the members that the program
' calls and hands the real work, reading and writing .xlsx files, on to ClosedXML. Charts are not
' drawn: a chart object only holds what the program sets on it.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlDown = -4121
        xlToRight = -4161
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>
        ''' Quit does nothing in this stub and Visible is only stored, whereas Excel's Quit ends the
        ''' Excel process and its Visible shows or hides the Excel window.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Workbook
            Return New Workbook(Filename)
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly path As String
        Friend ReadOnly Book As XLWorkbook
        Public ReadOnly Property Sheets As Sheets

        Friend Sub New(Filename As String)
            path = Filename
            Book = New XLWorkbook(Filename)
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public Sub Save()
            Book.SaveAs(path)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = False)
            If CBool(SaveChanges) Then Save()
            Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly owner As Workbook

        Friend Sub New(book As Workbook)
            owner = book
        End Sub

        ' 1-based by position, or by name.
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return New Worksheet(owner.Book.Worksheet(CStr(Index)))
                Return New Worksheet(owner.Book.Worksheet(CInt(Index)))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return owner.Book.Worksheets.Count
            End Get
        End Property

        ' Adds a sheet after the sheet given, else at the end.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
            Dim n As Integer = Count + 1
            Do While owner.Book.Worksheets.Contains("Sheet" & n)
                n += 1
            Loop
            Dim position As Integer = Count + 1
            ' Before is ignored in this stub, unlike Excel, which puts the new sheet ahead of the
            ' sheet passed as Before; with neither argument, Excel puts it ahead of the active
            ' sheet rather than at the end.
            If After IsNot Nothing Then position = CType(After, Worksheet).Sheet.Position + 1
            Return New Worksheet(owner.Book.Worksheets.Add("Sheet" & n, position))
        End Function
    End Class

    Public Enum XlChartType
        xlLineMarkers = 65
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet
        Private ReadOnly charts As New ChartObjects

        Friend Sub New(ws As IXLWorksheet)
            Sheet = ws
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        ' Charts are kept on this object only: Excel's drawing is not rebuilt.
        Public Function ChartObjects() As ChartObjects
            Return charts
        End Function

        Public ReadOnly Property Cells(RowIndex As Object, ColumnIndex As Object) As Range
            Get
                Return New Range(Sheet, CInt(RowIndex), CInt(ColumnIndex), CInt(RowIndex), CInt(ColumnIndex))
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Range, Cell2 As Range) As Range
            Get
                Return New Range(Sheet, Math.Min(Cell1.Row, Cell2.Row), Math.Min(Cell1.Column, Cell2.Column),
                                 Math.Max(Cell1.Row, Cell2.Row), Math.Max(Cell1.Column, Cell2.Column))
            End Get
        End Property
    End Class

    Public Class Range
        Private ReadOnly sheet As IXLWorksheet
        Private ReadOnly row2, column2 As Integer
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Friend Sub New(ws As IXLWorksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            sheet = ws
            Row = r1
            Column = c1
            row2 = r2
            column2 = c2
        End Sub

        Private Shared Function Read(c As IXLCell) As Object
            Dim v As XLCellValue = c.Value
            If v.IsBlank Then Return Nothing
            If v.IsNumber Then Return v.GetNumber()
            If v.IsBoolean Then Return v.GetBoolean()
            If v.IsText Then Return v.GetText()
            Return v.ToString()
        End Function

        Private Shared Sub Write(c As IXLCell, value As Object)
            If value Is Nothing Then
                c.Clear(XLClearOptions.Contents)
            ElseIf TypeOf value Is String Then
                c.Value = CStr(value)
            ElseIf TypeOf value Is Boolean Then
                c.Value = CBool(value)
            ElseIf TypeOf value Is Date Then
                c.Value = CDate(value)
            Else
                Dim d As Double = CDbl(value)
                If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then c.Value = d.ToString() Else c.Value = d
            End If
        End Sub

        ' One cell: its value, Nothing when empty. Several cells: a 1-based array (row, column).
        Public Property Value As Object
            Get
                If Row = row2 AndAlso Column = column2 Then Return Read(sheet.Cell(Row, Column))
                Dim a As Object(,) = CType(Array.CreateInstance(GetType(Object), New Integer() {row2 - Row + 1, column2 - Column + 1}, New Integer() {1, 1}), Object(,))
                For r As Integer = Row To row2
                    For c As Integer = Column To column2
                        a(r - Row + 1, c - Column + 1) = Read(sheet.Cell(r, c))
                    Next
                Next
                Return a
            End Get
            Set(value As Object)
                Dim a As Array = TryCast(value, Array)
                For r As Integer = Row To row2
                    For c As Integer = Column To column2
                        If a Is Nothing Then
                            Write(sheet.Cell(r, c), value)
                        Else
                            Write(sheet.Cell(r, c), a.GetValue(r - Row + a.GetLowerBound(0), c - Column + a.GetLowerBound(1)))
                        End If
                    Next
                Next
            End Set
        End Property

        ' Excel's rule: from a filled cell whose next cell is filled, the last filled cell of that
        ' run; otherwise the next filled cell, or the sheet's edge.
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                Dim dr As Integer = If(Direction = XlDirection.xlDown, 1, 0)
                Dim dc As Integer = 1 - dr
                Dim lastRow As Integer = XLHelper.MaxRowNumber, lastCol As Integer = XLHelper.MaxColumnNumber
                Dim r As Integer = Row, c As Integer = Column
                Dim filled = Function(rr As Integer, cc As Integer) Not sheet.Cell(rr, cc).IsEmpty()
                If filled(r, c) AndAlso r + dr <= lastRow AndAlso c + dc <= lastCol AndAlso filled(r + dr, c + dc) Then
                    Do While r + dr <= lastRow AndAlso c + dc <= lastCol AndAlso filled(r + dr, c + dc)
                        r += dr : c += dc
                    Loop
                Else
                    Dim used As IXLCell = sheet.LastCellUsed()
                    Dim limit As Integer = If(used Is Nothing, 0, If(dr = 1, used.Address.RowNumber, used.Address.ColumnNumber))
                    Do
                        r += dr : c += dc
                        If (dr = 1 AndAlso r > limit) OrElse (dc = 1 AndAlso c > limit) Then
                            r = If(dr = 1, lastRow, Row) : c = If(dc = 1, lastCol, Column)
                            Exit Do
                        End If
                    Loop Until filled(r, c)
                End If
                Return New Range(sheet, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property Interior As New Interior(Me)

        Friend Iterator Function EachCell() As IEnumerable(Of IXLCell)
            For r As Integer = Row To row2
                For c As Integer = Column To column2
                    Yield sheet.Cell(r, c)
                Next
            Next
        End Function
    End Class

    Public Class ChartObjects
        Inherits List(Of ChartObject)

        ''' <summary>
        ''' Left, Top, Width and Height are ignored in this stub, whereas Excel uses them to place
        ''' and size the chart on the sheet.
        ''' </summary>
        Public Overloads Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim c As New ChartObject
            MyBase.Add(c)
            Return c
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
    End Class

    ' Holds what the program sets; nothing is drawn.
    Public Class Chart
        Private ReadOnly axisList As New Dictionary(Of XlAxisType, Axis)
        Public Property ChartType As XlChartType
        Public Property HasTitle As Boolean
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public Property Source As Range

        Public Sub SetSourceData(Source As Range)
            Me.Source = Source
        End Sub

        Public Function Axes(Type As XlAxisType) As Axis
            If Not axisList.ContainsKey(Type) Then axisList(Type) = New Axis
            Return axisList(Type)
        End Function
    End Class

    Public Class Axis
        Public Property HasTitle As Boolean
        Public ReadOnly Property AxisTitle As New ChartTitle
    End Class

    Public Class ChartTitle
        Public Property Text As String
    End Class

    Public Class Interior
        Private ReadOnly owner As Range

        Friend Sub New(r As Range)
            owner = r
        End Sub

        ' An RGB integer as VB's RGB makes it: red + green * 256 + blue * 65536.
        Public Property Color As Object
            Get
                ' Only the first cell is read in this stub, so a range whose cells have different
                ' fills reports that cell's colour, where Excel gives Null.
                Dim c As IXLCell = owner.EachCell().First()
                If c.Style.Fill.PatternType = XLFillPatternValues.None Then Return 16777215
                Dim k As System.Drawing.Color = c.Style.Fill.BackgroundColor.Color
                Return CInt(k.R) + CInt(k.G) * 256 + CInt(k.B) * 65536
            End Get
            Set(value As Object)
                Dim v As Integer = CInt(value)
                Dim k As XLColor = XLColor.FromArgb(v And 255, (v >> 8) And 255, (v >> 16) And 255)
                For Each c As IXLCell In owner.EachCell()
                    c.Style.Fill.BackgroundColor = k
                Next
            End Set
        End Property
    End Class

End Namespace
