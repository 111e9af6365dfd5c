Imports System.Reflection

''' <summary>
''' What the tests share: a fresh folder that stands as the program's own (strPath), a Hamlog.hdb
''' made with shapelib's dbfcreate and dbfadd, and a driver that answers the modal windows a click
''' opens. Each test starts as a new start of the program would.
''' </summary>
Public MustInherit Class ProgramTest
    Protected Folder As String
    Protected Messages As New List(Of String)

    <SetUp>
    Public Sub NewProgramFolder()
        Folder = Path.Combine(Path.GetTempPath(), "hamlog2adif-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Messages.Clear()
        ' The program's strPath ends in a backslash, which MONO_IOMAP and the stand-ins take.
        hamlog2adif.Module1.strPath = Folder & "\"
        hamlog2adif.Module1.hamlogpath = ""
        For Each table In {Hamlog.thw_code_ary_csv, Hamlog.continent_ary_csv, Hamlog.thw_code_ary_mas, Hamlog.dxcc_no_ary_mas,
                           Hamlog.paper_qsl_rcvd_mark_ary_csv, Hamlog.lotw_qsl_rcvd_mark_ary_csv, Hamlog.paper_lotw_qsl_rcvd_mark_ary_csv}
            table.Clear()
        Next
    End Sub

    <TearDown>
    Public Sub CloseProgram()
        For Each window In Application.OpenForms.Cast(Of Form)().ToList()
            window.Dispose()
        Next
        hamlog2adif.My.MyProject.Forms.Form1 = Nothing
        Directory.Delete(Folder, True)
    End Sub

    Protected ReadOnly Property Form1 As hamlog2adif.Form1
        Get
            Return hamlog2adif.My.MyProject.Forms.Form1
        End Get
    End Property

    Protected Function ProgramFile(name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>
    ''' Makes Hamlog.hdb in the folder, each record the log's fields 1 to 10: call, date, time, his,
    ''' my, frequency, mode, code, grid locator and QSL.
    ''' </summary>
    Protected Function MakeLog(ParamArray records()() As String) As String
        Dim dbf = ProgramFile("Hamlog.dbf")
        Run("dbfcreate", {dbf, "-s", "CALLS", "12", "-s", "DATE", "8", "-s", "TIME", "6", "-s", "HIS", "3", "-s", "MY", "3",
                          "-s", "FREQ", "9", "-s", "MODE", "6", "-s", "CODE", "6", "-s", "GL", "6", "-s", "QSL", "3"})
        For Each record In records
            Run("dbfadd", {dbf}.Concat(record).ToArray())
        Next
        Dim log = ProgramFile("Hamlog.hdb")
        File.Move(dbf, log)
        Return log
    End Function

    Private Shared Sub Run(command As String, args As String())
        Dim start As New ProcessStartInfo(command, String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False}
        Using p = Process.Start(start)
            p.WaitForExit()
            Assert.That(p.ExitCode, Iz.EqualTo(0), command)
        End Using
    End Sub

    ''' <summary>
    ''' Runs click while the steps, one after another, act in the modal windows it opens. Every
    ''' message box shown meanwhile is read into Messages and closed.
    ''' </summary>
    Protected Sub Drive(click As Action, ParamArray steps() As Action)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                        Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        RunSteps(New Queue(Of Action)(steps))
        Try
            click()
        Finally
            closer.Dispose()
        End Try
    End Sub

    ' Each step gets a timer of its own, started once the step before it has returned.
    Private Shared Sub RunSteps(steps As Queue(Of Action))
        If steps.Count = 0 Then Return
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               t.Dispose()
                               steps.Dequeue()()
                               RunSteps(steps)
                           End Sub
        t.Start()
    End Sub

    Protected Shared Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function
End Class
