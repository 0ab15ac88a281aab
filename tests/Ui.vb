Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Test helper: runs every test body on one UI thread (the forms' default instances belong to
''' it), closes the program's message boxes from the test side and keeps their texts, makes test
''' workbooks and raises the forms' events as a user's actions do.
''' </summary>
Public Module Ui
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private uiThread As Thread
    Public ReadOnly Messages As New List(Of String)

    Public Sub Run(body As Action)
        If uiThread Is Nothing Then
            uiThread = New Thread(AddressOf Pump) With {.IsBackground = True}
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         Try
                             Messages.Clear()
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub Pump()
        Dim closer As New Windows.Forms.Timer With {.Interval = 40}
        AddHandler closer.Tick, AddressOf CloseMessageBoxes
        closer.Start()
        For Each body In work.GetConsumingEnumerable()
            body()
        Next
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                f.DialogResult = DialogResult.OK
                f.Close()
            End If
        Next
    End Sub

    Public ReadOnly Property Main As dalratec.TopForm
        Get
            Dim f = Global.dalratec.My.MyProject.Forms.TopForm
            If Not f.Visible Then f.Show()
            Return f
        End Get
    End Property

    Public ReadOnly Property Selection As dalratec.ItemSelectionForm
        Get
            Return Global.dalratec.My.MyProject.Forms.ItemSelectionForm
        End Get
    End Property

    Public ReadOnly Property Fixing As dalratec.FixIRPForm
        Get
            Return Global.dalratec.My.MyProject.Forms.FixIRPForm
        End Get
    End Property

    ''' <summary>Calls a control's protected On... method, as a user's action would.</summary>
    Public Sub Raise(target As Object, method As String, args As EventArgs)
        Dim t As Type = target.GetType()
        Dim m As MethodInfo = Nothing
        Do While m Is Nothing
            m = t.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            t = t.BaseType
        Loop
        m.Invoke(target, New Object() {args})
    End Sub

    Public Sub Press(button As Control)
        Raise(button, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Presses a tab's Analyze button, checks its closing message and opens the workbook it saved.</summary>
    Public Function Analyze(button As Button, path As String) As XLWorkbook
        Press(button)
        Assert.Equal("Analysis results added to the Excel workbook.", Messages.Last())
        Return New XLWorkbook(path)
    End Function

    Public Sub Commit(combo As ComboBox, index As Integer)
        combo.SelectedIndex = index
        Raise(combo, "OnSelectionChangeCommitted", EventArgs.Empty)
    End Sub

    Public Sub ClickCell(grid As DataGridView, col As Integer, row As Integer)
        grid.CurrentCell = grid(col, row)
        Raise(grid, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(col, row, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
    End Sub

    Public Sub Drop(path As String)
        Dim data As New DataObject(DataFormats.FileDrop, New String() {path})
        Raise(Main, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ''' <summary>A workbook in a new temporary folder, filled by the test.</summary>
    Public Function NewBook(fill As Action(Of XLWorkbook)) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "dalratec-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim path = IO.Path.Combine(folder, "book.xlsx")
        Using wb As New XLWorkbook()
            fill(wb)
            wb.SaveAs(path)
        End Using
        Return path
    End Function

    ''' <summary>
    ''' A data sheet: with a key, row 1 holds the correct answers, then the label row, then one row
    ''' per examinee with its ID in column A.
    ''' </summary>
    Public Sub AddAnswers(wb As XLWorkbook, name As String, labels As String(), answers As Object(,), Optional key As Object() = Nothing)
        Dim ws = wb.Worksheets.Add(name)
        Dim top As Integer = 1
        If key IsNot Nothing Then
            ws.Cell(1, 1).Value = "Key"
            For j = 0 To key.Length - 1
                SetCell(ws.Cell(1, j + 2), key(j))
            Next
            top = 2
        End If
        ws.Cell(top, 1).Value = "ID"
        For j = 0 To labels.Length - 1
            ws.Cell(top, j + 2).Value = labels(j)
        Next
        For i = 0 To answers.GetLength(0) - 1
            ws.Cell(top + i + 1, 1).Value = "S" & (i + 1)
            For j = 0 To answers.GetLength(1) - 1
                SetCell(ws.Cell(top + i + 1, j + 2), answers(i, j))
            Next
        Next
    End Sub

    ''' <summary>The sheet row of the title of the table with this title, 0 when there is none.</summary>
    Public Function TableRow(ws As IXLWorksheet, title As String) As Integer
        For r = 1 To ws.LastRowUsed().RowNumber()
            If ws.Cell(r, 1).GetString() = title Then Return r
        Next
        Return 0
    End Function

    Private Sub SetCell(c As IXLCell, v As Object)
        If v Is Nothing Then Return
        If TypeOf v Is String Then c.Value = CStr(v) Else c.Value = CDbl(v)
    End Sub

    ''' <summary>
    ''' Opens the book, chooses the sheet and selects every item as a user does: the top-left
    ''' answer cell, the key row when given, the missing indicator, Set and Set.
    ''' </summary>
    Public Sub SelectAll(path As String, sheet As String, scoring As Boolean, Optional missing As Integer = 0)
        Drop(path)
        Commit(Main.DataSheetNameCombo, Main.DataSheetNameCombo.Items.IndexOf(sheet))
        Dim ff = Selection
        ff.MissingCombo.SelectedIndex = missing
        ClickCell(ff.Data11GridView, 2, If(scoring, 3, 2))
        If scoring Then
            ff.ScoringCheckBox.Checked = True
            ClickCell(ff.Data11GridView, 1, 1)
        End If
        Press(ff.Data11Button)
        Press(ff.ItemSelectSetButton)
    End Sub
End Module
