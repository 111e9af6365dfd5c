Imports System.IO

Public Class Form1
    Dim Form1_Top As String
    Dim Form1_Left As String
    Dim Form1_Height As String
    Dim Form1_Width As String

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label4.Text = ""
        Label5.Text = ""
        Label6.Text = ""
        Me.Text = " hamlog2adif.exe " & " ver : " & AppVersion & Space(40) & "@evvotec"
        ' Bounds are applied only when the position file exists, so a first run keeps the
        ' designer's placement.
        If File.Exists(strPath & "Form1_posi.ini") = True Then
            load_posi_Form()
            Me.Top = Val(Form1_Top)
            Me.Left = Val(Form1_Left)
            Me.Height = Val(Form1_Height)
            Me.Width = Val(Form1_Width)
        End If

        fileName1 = strPath & "hamlog2adif.ini"
        If System.IO.File.Exists(fileName1) = True Then
            'hamlog2adif.ini 読み込み
            ini_read()
            ' An empty path means no file has been chosen yet, so conversion stays disabled.
            If hamlogpath <> "" Then
                TextBox1.Text = hamlogpath
                ' Puts the caret after the last character with no selection, so the end of a long
                ' path, including the file name, is where the caret sits.
                TextBox1.Select(TextBox1.Text.Length, 0)
                ' ChangeExtension swaps only the extension, so C:\Hamlog\Hamlog.hdb becomes
                ' C:\Hamlog\Hamlog.adi in the same folder.
                out_fileName = Path.ChangeExtension(hamlogpath, ".adi")
                TextBox2.Text = out_fileName
                TextBox2.Select(TextBox2.Text.Length, 0)
                Button2.Enabled = True
                read_hdb_rec()
                ' recno is read after read_hdb_rec returns and shown with the counter suffix.
                Label4.Text = recno.ToString + " 件"
                QslRcvdToolStripMenuItem.Enabled = True
            Else
                Button2.Enabled = False
                QslRcvdToolStripMenuItem.Enabled = False
            End If
        Else
            Button2.Enabled = False
            QslRcvdToolStripMenuItem.Enabled = False
        End If
    End Sub

    Private Sub InfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InfoToolStripMenuItem.Click

        ' The array has 31 slots, but only indexes 0 to 11 are joined below.
        Dim str(30) As String
        str(0) = "操　作　の　説　明"
        str(1) = ""
        str(2) = "最初に Hamlog.hdb のある場所を [ 参照 ] ボタンを"
        str(3) = "クリックして選択・指定して下さい。"
        str(4) = ""
        str(5) = "次にメニューの　[ QSL 受領マーク ] にて　（別ウインドウが開きます。）"
        str(6) = "[ 取得 ] をクリックして　Hamlog.hdb で使用されている"
        str(7) = "ＱＳＬ受領マークを取得します。"
        str(8) = "一覧が表示されたら [ 説明 ] を読み操作・処理をして下さい。"
        str(9) = ""
        str(10) = "[ 変換 ]　処理は、その後で行って下さい。"
        str(11) = ""

        ' buf is cleared first so that text from any earlier use is not shown again.
        buf = ""
        For i As Integer = 0 To 11
            buf = buf & str(i) & vbCrLf
        Next

        MessageBox.Show(buf)

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        save_posi_Form()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        save_posi_Form()
        Application.Exit()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ofd As New System.Windows.Forms.OpenFileDialog()

        With ofd
            .InitialDirectory = "C:\Hamlog\"
            .Filter = _
                "Hamlog.hdb files (*.hdb)|*.hdb"
            .FilterIndex = 1
            ' RestoreDirectory puts the process's current directory back after the dialog closes.
            .RestoreDirectory = True
            If ofd.ShowDialog() = DialogResult.OK Then

                hamlogpath = ofd.FileName   'フルパス
                TextBox1.Text = hamlogpath
                'out_FileName
                out_fileName = Path.ChangeExtension(hamlogpath, ".adi")
                TextBox1.Text = hamlogpath
                TextBox2.Text = out_fileName

                'レコード件数
                read_hdb_rec()

                TextBox1.Select(TextBox1.Text.Length, 0)
                TextBox2.Select(TextBox2.Text.Length, 0)

                Label4.Text = recno.ToString + " 件"
                Button2.Enabled = True
                QslRcvdToolStripMenuItem.Enabled = True

                ' ini_write is reached only on OK, after hamlogpath holds the new choice, so a
                ' cancelled dialog saves nothing here.
                ini_write()

            End If
        End With

    End Sub

    Private Sub load_posi_Form()

        Dim fileName As String = strPath & "" & "Form1_posi.ini"
        ' FreeFile returns a file number not already open, so this read cannot collide with
        ' another open file.
        Dim fileNo As Integer = FreeFile()
        FileOpen(fileNo, fileName, OpenMode.Input)
        Do Until EOF(fileNo)
            ' Each line, for example "Form1_Left=250", arrives in tmp, and the matching key prefix
            ' is stripped below to leave "250".
            Input(fileNo, tmp)
            ' InStr matches the key anywhere in the line, and none of the four keys contains
            ' another, so each line fills at most one field.
            If InStr(tmp, "Form1_Top=") > 0 Then
                Form1_Top = Replace(tmp, "Form1_Top=", "")
            End If
            If InStr(tmp, "Form1_Left=") > 0 Then
                Form1_Left = Replace(tmp, "Form1_Left=", "")
            End If
            If InStr(tmp, "Form1_Height=") > 0 Then
                Form1_Height = Replace(tmp, "Form1_Height=", "")
            End If
            If InStr(tmp, "Form1_Width=") > 0 Then
                Form1_Width = Replace(tmp, "Form1_Width=", "")
            End If
        Loop
        FileClose(fileNo)

    End Sub

    Private Sub save_posi_Form()
        ' The Integer values are stored as text here and turned back into numbers by Val on load.
        ' A minimized window keeps its place and size in RestoreBounds.
        Dim normal As Rectangle = If(Me.WindowState = FormWindowState.Minimized, Me.RestoreBounds, Me.Bounds)
        Form1_Top = normal.Top
        Form1_Left = normal.Left
        Form1_Height = normal.Height
        Form1_Width = normal.Width

        fileName5 = strPath & "Form1_posi.ini"

        ' Output mode replaces the whole file, so all four lines are rewritten on every save.
        FileOpen(fileNo5, fileName5, OpenMode.Output)
        PrintLine(fileNo5, "Form1_Top=" & Form1_Top)
        PrintLine(fileNo5, "Form1_Left=" & Form1_Left)
        PrintLine(fileNo5, "Form1_Height=" & Form1_Height)
        PrintLine(fileNo5, "Form1_Width=" & Form1_Width)
        FileClose(fileNo5)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Disabling the form blocks clicks, including a second Button2 press, until both steps
        ' below have returned or thrown.
        Me.Enabled = False
        Try
            ' read_mas_sub must return before conv_hdb_to_adif starts, and an exception from
            ' either one skips the rest of the Try block.
            read_mas_sub()
            conv_hdb_to_adif()
        Finally
            ' Because this is in Finally, the form is enabled again even when a step throws.
            Me.Enabled = True
        End Try
    End Sub


    Private Sub QslRcvdToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QslRcvdToolStripMenuItem.Click
        Dim f2 As New Form2
        ' Passing Me makes this form the owner, and the call blocks until Form2 closes.
        f2.ShowDialog(Me)
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is released
        ' here.
        f2.Dispose()
    End Sub
End Class
