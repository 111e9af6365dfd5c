''' <summary>
''' The main window: its start, 終了, 説明, and choosing a log with 参照.
''' </summary>
<TestFixture>
Public Class Form1Tests
    Inherits ProgramTest

    <Test>
    Public Sub StartRestoresPositionAndSizeAndTheCloseBoxSavesThem()
        ' Keys are read as Top 40, Left 50, Height 300, Width 600, and in Rectangle order they
        ' become (50, 40, 600, 300).
        File.WriteAllLines(ProgramFile("Form1_posi.ini"), {"Form1_Top=40", "Form1_Left=50", "Form1_Height=300", "Form1_Width=600"})
        Dim opened As Rectangle
        ' Application.Run goes through the program's real start. The step reads the restored
        ' bounds and then closes the window, which ends Run.
        Drive(Sub() hamlog2adif.My.MyProject.Application.Run(New String() {}),
              Sub()
                  opened = Form1.Bounds
                  ' Moving the window before closing lets the saved Left value be told apart from
                  ' the restored one.
                  Form1.Left = 70
                  Form1.Close()
              End Sub)
        Assert.That(opened, Iz.EqualTo(New Rectangle(50, 40, 600, 300)))
        Assert.That(File.ReadAllLines(ProgramFile("Form1_posi.ini")), Has.Member("Form1_Left=70"))
    End Sub

    <Test>
    Public Sub ExitSavesAllFourKeysAndClosesTheWindow()
        Form1.Show()
        ' For a window at (60, 30, 500, 250), Exit must write Top 30, Left 60, Height 250 and
        ' Width 500, in that key order.
        Form1.Bounds = New Rectangle(60, 30, 500, 250)
        Form1.ExitToolStripMenuItem.PerformClick()
        ' Gives the message loop a turn so the close started by the menu click is handled before
        ' the checks.
        Application.DoEvents()
        Assert.That(File.ReadAllLines(ProgramFile("Form1_posi.ini")),
                    Iz.EqualTo({"Form1_Top=30", "Form1_Left=60", "Form1_Height=250", "Form1_Width=500"}))
        Assert.That(Form1.Visible, Iz.False)
    End Sub

    <Test>
    Public Sub InfoShowsTheTwelveLinesOfInstructions()
        Form1.Show()
        Drive(AddressOf Form1.InfoToolStripMenuItem.PerformClick)
        ' The message text splits on CRLF into 13 parts.
        Dim lines = Messages.Single().Split({vbCrLf}, StringSplitOptions.None)
        Assert.That(lines.Length, Iz.EqualTo(13))
        Assert.That(lines(0), Iz.EqualTo("操　作　の　説　明"))
        Assert.That(lines(10), Iz.EqualTo("[ 変換 ]　処理は、その後で行って下さい。"))
    End Sub

    <Test>
    Public Sub FirstStartDisablesConvertAndQslMarksUntilBrowseChoosesTheLog()
        ' Two records are made so that the count in Label4 can be checked as "2 件".
        Dim log = MakeLog({"JA1ABC", "23/05/01", "08:30J", "599", "599", "7.025", "CW", "100", "PM95", "J *"},
                          {"W1AW", "23/05/01", "23:30U", "599", "599", "14.074", "FT8", "K", "FN31", "JEL"})
        Form1.Show()
        ' SetUp empties hamlogpath and no hamlog2adif.ini exists yet, so both actions start
        ' disabled.
        Assert.That(Form1.Button2.Enabled Or Form1.QslRcvdToolStripMenuItem.Enabled, Iz.False)
        Drive(AddressOf Form1.Button1.PerformClick,
              Sub()
                  ' The open dialog is found by its title. Its file name box is the only combo box
                  ' that is still empty.
                  Dim dialog = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Open")
                  dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.Text = "").Text = log
                  dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Open").PerformClick()
              End Sub)
        Assert.That(Form1.TextBox1.Text, Iz.EqualTo(log))
        Assert.That(Form1.TextBox2.Text, Iz.EqualTo(ProgramFile("Hamlog.adi")))
        Assert.That(Form1.Label4.Text, Iz.EqualTo("2 件"))
        Assert.That(Form1.Button2.Enabled And Form1.QslRcvdToolStripMenuItem.Enabled, Iz.True)
        ' 参照 also saves the chosen path, and the next start reads it back from this file.
        Assert.That(File.ReadAllText(ProgramFile("hamlog2adif.ini")), Does.Contain("hamlogpath=" & log))
    End Sub

    <Test>
    Public Sub NextStartRestoresTheSavedPath()
        hamlog2adif.Module1.hamlogpath = MakeLog({"JA1ABC", "23/05/01", "08:30J", "599", "599", "7.025", "CW", "100", "PM95", "J *"})
        ini_write()
        ' Clearing the variable makes Show take the path from the ini file and not from memory.
        hamlog2adif.Module1.hamlogpath = ""
        Form1.Show()
        Assert.That(Form1.TextBox1.Text, Iz.EqualTo(ProgramFile("Hamlog.hdb")))
        Assert.That(Form1.TextBox2.Text, Iz.EqualTo(ProgramFile("Hamlog.adi")))
        Assert.That(Form1.Label4.Text, Iz.EqualTo("1 件"))
        Assert.That(Form1.Button2.Enabled And Form1.QslRcvdToolStripMenuItem.Enabled, Iz.True)
    End Sub

    <Test>
    Public Sub AnEmptySavedPathLeavesConvertAndQslMarksDisabled()
        ' hamlogpath is still empty from SetUp, so an empty path is what gets saved.
        ini_write()
        Form1.Show()
        Assert.That(Form1.Button2.Enabled Or Form1.QslRcvdToolStripMenuItem.Enabled, Iz.False)
    End Sub
End Class
