Imports System.Text

''' <summary>
''' The QSL mark window, opened as Form1's QSL 受領マーク menu opens it.
''' </summary>
<TestFixture>
Public Class Form2Tests
    Inherits ProgramTest

    Private Function Marks() As String
        Return ProgramFile("qsl_rcvd_mark.csv")
    End Function

    Private Function Grid() As DataGridView
        Return OpenForm(Of hamlog2adif.Form2)().DataGridView1
    End Function

    ' Opens the window over a log with these QSL fields and a table with these lines (none: no
    ' table yet), and runs the steps in it; the last step is 戻る, which must end the dialog.
    Private Sub OpenMarks(qslFields As String(), table As String(), ParamArray steps() As Action)
        ' Each QSL field becomes the tenth field of an otherwise identical record, one record per
        ' field.
        hamlogpath = MakeLog(qslFields.Select(Function(qsl) {"JA1ABC", "23/05/01", "08:30J", "599", "599", "7.025", "CW", "100", "PM95", qsl}).ToArray())
        ini_write()
        ' Passing Nothing leaves no qsl_rcvd_mark.csv at all.
        If table IsNot Nothing Then File.WriteAllLines(Marks(), table)
        Form1.Show()
        ' The menu opens Form2 modally, so PerformClick returns only after a step ends the dialog.
        ' For that reason 戻る (ExitToolStripMenuItem) is always added as the last step.
        Drive(AddressOf Form1.QslRcvdToolStripMenuItem.PerformClick,
              steps.Concat({Sub() OpenForm(Of hamlog2adif.Form2)().ExitToolStripMenuItem.PerformClick()}).ToArray())
    End Sub

    ' Makes on the grid, at the cell, the calls a real double-click makes: down, up and click, then
    ' down with two clicks, up and the double-click.
    Private Sub DoubleClick(row As Integer, column As Integer)
        ' The arguments are column first, then row. The point 5 pixels inside the cell's corner
        ' lands on that cell.
        Dim cell = Grid().GetCellDisplayRectangle(column, row, False)
        For Each clicks In {1, 2}
            Dim at As New MouseEventArgs(MouseButtons.Left, clicks, cell.X + 5, cell.Y + 5, 0)
            For Each name In If(clicks = 1, {"OnMouseDown", "OnMouseUp", "OnClick", "OnMouseClick"},
                                            {"OnMouseDown", "OnMouseUp", "OnDoubleClick", "OnMouseDoubleClick"})
                ' These handlers are protected, so reflection calls them on the grid. This lets
                ' the grid's own cell handling run the way it does for real mouse input.
                GetType(DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid(), {at})
            Next
        Next
    End Sub

    <Test>
    Public Sub GetGathersTheLogsMarksKeepingTheTagsSet()
        Dim shown As New List(Of String)
        ' Log marks are "*" from both "J *" and "JE*", "L" and "P", plus "J", which has no mark.
        ' The table already holds P, Q, B and U, with tags.
        OpenMarks({"J *", "JEL", "JE*", "J", "JEP"},
                  {"mark,paper,LoTW", "P,*,", "Q, ,*", "B,*,*", "U, , "},
                  Sub() OpenForm(Of hamlog2adif.Form2)().GetToolStripMenuItem.PerformClick(),
                  Sub() shown.AddRange(Grid().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value).Trim())))
        Assert.That(Messages, Iz.EqualTo({"qsl_rcvd_mark.csv 作 成 終 了"}))
        ' P, Q, B and U keep their tags even when the log lacks them. The new marks "*" and "L"
        ' appear once each, with blank tags.
        Assert.That(File.ReadAllLines(Marks()), Iz.EqualTo({"mark,paper,LoTW", "P,*,", "Q, ,*", "B,*,*", "*, , ", "L, , ", "U, , "}))
        Assert.That(shown, Iz.EqualTo({"P", "Q", "B", "*", "L", "U"}))
    End Sub

    <Test>
    Public Sub WithoutATableTheWindowOpensAndGetThenSaveKeepsTheGatheredMarks()
        OpenMarks({"J *", "JEL"}, Nothing,
                  Sub() OpenForm(Of hamlog2adif.Form2)().GetToolStripMenuItem.PerformClick(),
                  Sub() OpenForm(Of hamlog2adif.Form2)().SaveToolStripMenuItem.PerformClick())
        Assert.That(Messages.First(), Iz.EqualTo("qsl_rcvd_mark.csv 作 成 終 了"))
        ' Skip(1) leaves out the header line. Save writes the blank tags " , " of the gathered
        ' marks as empty, giving ",,".
        Assert.That(File.ReadAllLines(Marks(), Encoding.GetEncoding("Shift_JIS")).Skip(1), Iz.EqualTo({"*,,", "L,,"}))
    End Sub

    <Test>
    Public Sub DoubleClicksOnOneCellAfterAnotherWriteAndClearStars()
        ' The first two double-clicks fill row 0's blank paper and LoTW cells with stars. After
        ' RadioButton2 is clicked, a double-click on row 1's paper star clears it.
        OpenMarks({"J *"}, {"mark,paper,LoTW", "*, , ", "L,*, "},
                  Sub() DoubleClick(0, 1),
                  Sub() DoubleClick(0, 2),
                  Sub() OpenForm(Of hamlog2adif.Form2)().RadioButton2.PerformClick(),
                  Sub() DoubleClick(1, 1),
                  Sub() OpenForm(Of hamlog2adif.Form2)().SaveToolStripMenuItem.PerformClick())
        Assert.That(File.ReadAllLines(Marks(), Encoding.GetEncoding("Shift_JIS")).Skip(1), Iz.EqualTo({"*,*,*", "L,,"}))
    End Sub

    <Test>
    Public Sub SaveWritesTheHeaderAndTrimmedRows()
        OpenMarks({"J *"}, {"mark,paper,LoTW", "*, , ", "L, ,*"},
                  Sub() DoubleClick(0, 1),
                  Sub() OpenForm(Of hamlog2adif.Form2)().SaveToolStripMenuItem.PerformClick())
        ' Save writes its own header in place of the one read. It trims cell blanks, so "*, , "
        ' with its paper cell starred becomes "*,*,", and "L, ,*" becomes "L,,*".
        Assert.That(File.ReadAllLines(Marks(), Encoding.GetEncoding("Shift_JIS")), Iz.EqualTo({" rcvd, 紙, LoTW", "*,*,", "L,,*"}))
        ' strPath ends in a backslash, so the file name follows it directly.
        Assert.That(Messages, Iz.EqualTo({"現在表示中のデータを " & strPath & "qsl_rcvd_mark.csv で保存しました。"}))
    End Sub

    <Test>
    Public Sub BackSavesThePositionThatTheNextOpeningRestores()
        Dim reopened As Rectangle
        ' The only step moves the window, and the appended 戻る then saves it as Top 90, Left 80,
        ' Height 400, Width 250.
        OpenMarks({"J *"}, {"mark,paper,LoTW"}, Sub() OpenForm(Of hamlog2adif.Form2)().Bounds = New Rectangle(80, 90, 250, 400))
        Assert.That(File.ReadAllLines(ProgramFile("Form2_posi.ini")),
                    Iz.EqualTo({"Form2_Top=90", "Form2_Left=80", "Form2_Height=400", "Form2_Width=250"}))
        Drive(AddressOf Form1.QslRcvdToolStripMenuItem.PerformClick,
              Sub() reopened = OpenForm(Of hamlog2adif.Form2)().Bounds,
              Sub() OpenForm(Of hamlog2adif.Form2)().Close())
        Assert.That(reopened, Iz.EqualTo(New Rectangle(80, 90, 250, 400)))
    End Sub

    <Test>
    Public Sub HelpExplainsTheMarks()
        OpenMarks({"J *"}, {"mark,paper,LoTW"}, Sub() OpenForm(Of hamlog2adif.Form2)().HelpToolStripMenuItem.PerformClick())
        ' The help text splits on CRLF into 15 parts, and the first and fourteenth are checked.
        Dim lines = Messages.Single().Split({vbCrLf}, StringSplitOptions.None)
        Assert.That(lines.Length, Iz.EqualTo(15))
        Assert.That(lines(0), Iz.EqualTo("紙 QSL 受領か、LoTW で CFM かを選択します。"))
        Assert.That(lines(13), Iz.EqualTo("必要により [ Save ] ボタンをクリックして保存する。"))
    End Sub
End Class
