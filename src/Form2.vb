' Lets the user record, for each QSL received mark, whether it stands for a paper QSL or a LoTW
' confirmation, kept in qsl_rcvd_mark.csv under strPath. The Get menu reads one mark character per
' Hamlog record and merges the marks with the rows already in the CSV. It then rewrites the file
' and shows it in the grid. Double clicks write or clear a star in a cell, following the radio
' buttons, and Save writes the grid back to the same file. The window's place and size go to
' Form2_posi.ini on closing and are read back on loading.
Imports System.IO


Public Class Form2

    ''' <summary>
    ''' Full path of the CSV. Load and Get both rebuild it from strPath, and disp_csv_sub reads it.
    ''' </summary>
    Dim in_file_disp As String
    ''' <summary>
    ''' 1 means a double click writes a star and 0 means it clears the cell. It always matches
    ''' whichever radio button is checked.
    ''' </summary>
    Private write_flag As Integer
    ''' <summary>
    ''' The four bounds are kept as text because they go to and from ini lines as strings. Load
    ''' turns them back into numbers with Val.
    ''' </summary>
    Private Form2_Top As String
    Private Form2_Left As String
    Private Form2_Height As String
    Private Form2_Width As String


    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ini_read runs before any path is built from strPath.
        ini_read()
        in_file_disp = strPath + "qsl_rcvd_mark.csv"
        ' Without the ini file, the form keeps its designer position and size.
        If File.Exists(strPath + "Form2_posi.ini") = True Then
            Call load_posi_Form()
            Me.Top = Val(Form2_Top)         ' フォームの見え位置
            Me.Left = Val(Form2_Left)
            Me.Height = Val(Form2_Height)   ' フォームの大きさ
            Me.Width = Val(Form2_Width)
        End If
        write_flag = 1       '　最初は書き込みモード

        ' Setting Checked raises RadioButton1_CheckedChanged only if the value actually changes.
        ' The flag and colours are therefore also set directly here.
        RadioButton1.Checked = True
        RadioButton1.ForeColor = Color.Blue

        RadioButton2.Checked = False
        RadioButton2.ForeColor = Color.Black

        ' Before 取得 has made qsl_rcvd_mark.csv, the window opens with an empty grid.
        If File.Exists(in_file_disp) = True Then Call disp_csv_sub()
    End Sub


    ''' <summary>
    ''' Builds a fresh three-column string DataTable from the CSV and binds it to the grid. Load
    ''' calls it once, and Get calls it after rewriting the file.
    ''' </summary>
    Private Sub disp_csv_sub()

        DataGridView1.DefaultCellStyle.Font = New Font("MSゴシック", 9)
        DataGridView1.RowHeadersVisible = False         ' 行ヘッダーを消す
        ' The custom header cells paint everything except the focus cue.
        DataGridView1.RowTemplate.HeaderCell = New dgvRowHeaderCell()
        For k As Integer = 0 To DataGridView1.ColumnCount - 1
            ' 列ヘッダー
            DataGridView1.Columns(k).HeaderCell = New dgvColumnHeaderCell()
        Next

        Dim colStyle1 As DataGridViewCellStyle = DataGridView1.ColumnHeadersDefaultCellStyle
        colStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' DataGridViewを作成
        Dim dataTable1 As New DataTable

        '列（フィールド）名を設定
        Dim buf As String = "rcvd,紙,LoTW"
        Dim delim() As Char = {","c}
        Dim fields() As String = buf.Split(delim)

        For k As Integer = 0 To 2
            dataTable1.Columns.Add( _
            New DataColumn(" " & fields(k), GetType(String)))
        Next

        '入力ファイルを1行ずつ読み込んで表示
        Using parser As New _
        Microsoft.VisualBasic.FileIO.TextFieldParser(in_file_disp, _
            System.Text.Encoding.Default)

            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(",")
            ' The first ReadFields consumes the header line. On an empty file it returns nothing
            ' and the loop below does not run.
            Dim data() As String = parser.ReadFields()

            Do Until parser.EndOfData
                'ファイルから1行読み込み
                data = parser.ReadFields()
                ' CounterI is reset for each line. A line may hold at most three fields, since a
                ' fourth would index past the three columns. Missing fields leave DBNull, which
                ' CsvFileSave turns into an empty string.
                CounterI = 0
                '新しい行を定義する
                Dim dataRow1 As DataRow = dataTable1.NewRow()
                '各列の値を設定
                For Each field As String In data
                    ' The two-space prefix only indents the display; CsvFileSave trims it off
                    ' again.
                    dataRow1(CounterI) = "  " & field
                    CounterI = CounterI + 1
                Next
                'DataTableの行に追加する
                dataTable1.Rows.Add(dataRow1)
            Loop
        End Using

        'DataSourceプロパティに設定してデータを表示
        DataGridView1.DataSource = dataTable1
        DataGridView1.AutoResizeColumns()       ' 自動調整　
        ' Fixed widths replace whatever AutoResizeColumns chose.
        DataGridView1.Columns(0).Width = 50
        DataGridView1.Columns(1).Width = 50
        DataGridView1.Columns(2).Width = 50

        DataGridView1.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Puts the current cell into edit mode; the double-click handler ends this edit before
        ' changing a value.
        DataGridView1.BeginEdit(True)

    End Sub


    Private Sub Form2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        With DataGridView1
            ' The grid stays 70 pixels from the top, with 40 pixels of width and 120 of height
            ' left for the frame and controls.
            .Top = 70
            .Width = Me.Width - 40
            .Height = Me.Height - 120
        End With
    End Sub


    ''' <summary>
    ''' ListBox1 collects untagged marks, and ListBox2 holds the marks of tagged rows. ListBox3
    ''' gathers the lines to write. Tagged rows are kept as they were. Marks with no tagged row are
    ''' added once, as blank rows, and the file is replaced by ListBox3.
    ''' </summary>
    Private Sub GetToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetToolStripMenuItem.Click

        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()


        ' qsl_rcvd_mark.csv 取得  csv 読み込み 
        in_file_disp = strPath + "qsl_rcvd_mark.csv"
        ' hamlog
        Hamlog.f = hamlogpath
        InitHamlogDLL()
        ' The dbf handle is opened only to count records into recno. It is closed before
        ' HamlogOpen reads records 1 to recno.
        OpenStatus = dbf_open(Hamlog.f, DbfHandleVar)
        recno = dbf_rcount(DbfHandleVar)
        dbf_close(DbfHandleVar)
        OpenStatus = HamlogOpen(ThreadSlot1, hamlogpath, 0)
        For c As Integer = 1 To recno
            ReadStatus = THW_read(ThreadSlot1, c, 2)
            THWVB_ReadBuffer(readbuffer, 1000, ThreadSlot1, 10)
            tmp = readbuffer.ToString
            ' Padding with three spaces makes sure a third character exists. For example, "AB"
            ' gives a space, which is then skipped as blank, while "xyM" gives "M".
            ScratchText1 = Mid(tmp & "   ", 3, 1)

            If Trim(ScratchText1) <> "" Then
                ListBox1.Items.Add(ScratchText1)
            End If
        Next
        HamlogClose(ThreadSlot1, 0)
        DoneHamlogDLL()
        in_file_disp = strPath + "qsl_rcvd_mark.csv"

        If IO.File.Exists(in_file_disp) = True Then
            Dim objReader As System.IO.StreamReader
            objReader = New System.IO.StreamReader(in_file_disp, _
                                                   System.Text.Encoding.Default)
            ' Discards the header line.
            tmp = objReader.ReadLine()
            Do While objReader.Peek() <> -1
                tmp = objReader.ReadLine()
                If Trim(tmp) <> "" Then
                    ' Quotes are removed before splitting, so ListBox3 stores the line without
                    ' quotes. Each line needs at least three fields, or buf(2) is out of range.
                    tmp = Replace(tmp, """", "")
                    Dim buf() As String
                    Dim delim() As String = {","}
                    buf = tmp.Split(delim, StringSplitOptions.None)
                    Buffer1 = buf(0)
                    Buffer3 = buf(2)
                    ' Rows with blank paper and LoTW fields carry no choice yet. Their mark
                    ' rejoins the collected marks. Tagged rows keep their whole line in ListBox3
                    ' and their mark in ListBox2.
                    If Trim(buf(1)) = "" And Trim(Buffer3) = "" Then
                        ' mark のみはリストボックスへ
                        ListBox1.Items.Add(Buffer1)
                    Else
                        ListBox2.Items.Add(Buffer1)            ' mark と　紙又はLoTW の時のリストボックスへ
                        ListBox3.Items.Add(tmp)
                    End If

                End If
            Loop
            objReader.Close()

        End If
        ' qsl_rcvd_mark.csv 取得完了  

        Dim texts As String()
        ' ReDim with Count makes Count+1 slots, so the last slot stays Nothing.
        ReDim texts(ListBox1.Items.Count)        ' 配列再定義

        '配列に格納する
        For i As Integer = 0 To ListBox1.Items.Count - 1
            texts(i) = ListBox1.Items(i).ToString()
        Next

        'ToArray()で再び配列に戻す
        Dim uniqueTexts As String() = texts.Distinct().ToArray()
        ' The minus one skips that trailing Nothing after Distinct. For example, A,B,A gives texts
        ' {A,B,A,Nothing} and unique {A,B,Nothing}, so the upper bound is 2 and j runs 0 to 1.
        ' With no marks, unique is {Nothing} and the loop does not run.
        FilePointer1 = uniqueTexts.GetUpperBound(0) - 1
        For j As Integer = 0 To FilePointer1
            FilePointer2 = ListBox2.Items.Count - 1
            ' FilePointer3 becomes 1 when the mark already has a tagged row in ListBox2.
            FilePointer3 = 0
            For k As Integer = 0 To FilePointer2
                Buffer1 = uniqueTexts(j)
                Buffer2 = ListBox2.Items(k).ToString
                If Buffer1 = Buffer2 Then
                    FilePointer3 = 1         ' 同じがあれば
                    Exit For
                End If
            Next
            If FilePointer3 = 0 Then
                ' Writes three fields with blank paper and LoTW. A later Get sees both fields
                ' blank and returns the mark to ListBox1.
                tmp = uniqueTexts(j) & ", , "
                ListBox3.Items.Add(tmp)         ' mark のみ保存 
            End If
        Next
        ' qsl_rcvd_mark を書き込み
        in_file_disp = strPath + "qsl_rcvd_mark.csv"

        ' False overwrites the whole file. Readers use Encoding.Default.
        Using sw As New StreamWriter(in_file_disp, False, System.Text.Encoding.Default)
            sw.WriteLine("mark,paper,LoTW")
            For i As Integer = 0 To ListBox3.Items.Count - 1
                sw.WriteLine(ListBox3.Items(i).ToString())
            Next
        End Using
        MessageBox.Show("qsl_rcvd_mark.csv 作 成 終 了")
        Call disp_csv_sub()

    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        ' Only entries 0 to 13 are filled and joined, one per line.
        Dim buff(30) As String
        Dim j As Integer

        buff(0) = "紙 QSL 受領か、LoTW で CFM かを選択します。"
        buff(1) = ""
        buff(2) = "左側は使われているＱＳＬ受領マークです。"
        buff(3) = "ＱＳＬ欄の右端の文字。"
        buff(4) = ""
        buff(5) = "＊が付いている、付いていないで、その受領マークが"
        buff(6) = "紙ＱＳＬで受領したか、LoTWでＣＦＭしたかを判別します。 "
        buff(7) = "マークを付けるには該当セルをダブルクリックします。"
        buff(8) = "判別されるのは [ ＊ を書く]　に　●が付いている時です。"
        buff(9) = ""
        buff(10) = " [ ＊ を消す]　に　●が付いている時は"
        buff(11) = "ダブルクリックされた該当セルの ＊ は消えます。"
        buff(12) = ""
        buff(13) = "必要により [ Save ] ボタンをクリックして保存する。"

        buf = ""
        For j = 0 To 13
            buf = buf + buff(j) + vbCrLf
        Next
        MessageBox.Show(buf)
    End Sub

    Private Sub DataGridView1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDoubleClick
        ' write_flag 1 writes a star into the current cell and 0 clears it. It is set only by the
        ' two radio buttons. The edit that disp_csv_sub began ends first, so that its editor's old
        ' text is not committed over the new value when the next cell is clicked. A grid with no
        ' rows has no current cell and nothing to mark.
        DataGridView1.EndEdit()
        If DataGridView1.CurrentCell Is Nothing Then Exit Sub
        If write_flag = 1 Then              ' 書き込みモードなら
            ' CsvFileSave trims the leading spaces, so the file holds just the star.
            DataGridView1.CurrentCell.Value = "    *"
        Else                                ' 消去モードなら
            DataGridView1.CurrentCell.Value = ""
        End If
    End Sub


    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then
            write_flag = 1
            ' Unchecking the other button raises its handler, which does nothing because its
            ' Checked is then False.
            RadioButton2.Checked = False
            RadioButton2.ForeColor = Color.Black
            RadioButton1.ForeColor = Color.Blue
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            write_flag = 0
            RadioButton1.Checked = False
            RadioButton1.ForeColor = Color.Black
            RadioButton2.ForeColor = Color.Blue
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        CsvFileSave(strPath + "qsl_rcvd_mark.csv")
    End Sub


    ''' <summary>
    ''' Writes the header from the column header texts, then every grid row with each field trimmed
    ''' and the fields joined by commas.
    ''' </summary>
    Private Sub CsvFileSave(ByVal SaveFileName As String)

        '保存先のファイル名
        Dim fileName = SaveFileName

        ' Shift JISで書き込む (BOM無し)
        Using sw As New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding("SHIFT_JIS"))
            ' CSVにする（カンマ区切り）
            Dim s1 As String = "" '区切り文字1
            Dim s3 As String = "," '区切り文字3
            Dim s2 As String = ""
            Dim Wtxt As String = "" '書き込む入力文字

            With DataGridView1

                ' 列数
                For c As Integer = 0 To .Columns.Count - 1
                    'フィールド名の書き込み 
                    s2 = .Columns(c).HeaderText
                    If s2.IndexOf(""""c) > -1 Then '"があるか検査
                        s2 = s2.Replace("""", "") '"があった場合は削除する
                    End If
                    If c = .Columns.Count - 1 Then
                        Wtxt = Wtxt & s1 & .Columns(c).HeaderText & s1
                    Else
                        Wtxt = Wtxt & s1 & .Columns(c).HeaderText & s3
                    End If
                Next
                sw.WriteLine(Wtxt)
                ' Removes the empty new-row line, so RowCount counts data rows only; that line's
                ' Value would have no ToString. The setting stays off afterwards.
                DataGridView1.AllowUserToAddRows = False
                ' 行数
                For p As Integer = 0 To .RowCount - 1
                    Wtxt = ""
                    ' 列数
                    For c As Integer = 0 To .Columns.Count - 1
                        ' DBNull.Value.ToString gives an empty string.
                        s2 = .Item(c, p).Value.ToString
                        If s2.IndexOf(""""c) > -1 Then '"があるか検査
                            s2 = s2.Replace("""", "") '"があった場合は削除する
                            s2 = Trim(s2)
                        End If
                        ' The trailing comma comes from the middle column's separator. For
                        ' example, "  A", "    *" and an empty cell become "A,*,".
                        If c = .Columns.Count - 1 Then '最後のフィールドならば
                            s2 = Trim(s2)
                            s1 = Trim(s1)
                            Wtxt = Wtxt & s1 & s2 & s1 '終端のカンマは不要
                            Wtxt = Trim(Wtxt)
                        Else
                            s2 = Trim(s2)
                            s3 = Trim(s3)
                            Wtxt = Wtxt & s1 & s2 & s3
                            Wtxt = Trim(Wtxt)
                        End If
                    Next
                    Wtxt = Trim(Wtxt)
                    '書き込む
                    sw.WriteLine(Wtxt)
                Next

            End With
        End Using
        MessageBox.Show("現在表示中のデータを " & fileName & " で保存しました。")

    End Sub


    Private Sub load_posi_Form()
        ' Each line is read and its key prefix is removed to leave the value. A key that is absent
        ' leaves its field as it was.
        Dim Path As String = strPath + "Form2_posi.ini"
        '設定ファイル読み込み
        Dim Fn As Integer = FreeFile()
        FileOpen(Fn, Path, OpenMode.Input)
        Do Until EOF(Fn)
            Input(Fn, tmp)
            If InStr(tmp, "Form2_Top=") > 0 Then Form2_Top = Replace(tmp, "Form2_Top=", "")
            If InStr(tmp, "Form2_Left=") > 0 Then Form2_Left = Replace(tmp, "Form2_Left=", "")
            If InStr(tmp, "Form2_Height=") > 0 Then Form2_Height = Replace(tmp, "Form2_Height=", "")
            If InStr(tmp, "Form2_Width=") > 0 Then Form2_Width = Replace(tmp, "Form2_Width=", "")
        Loop
        FileClose(Fn)

    End Sub

    Private Sub save_posi_Form()
        ' A minimized window keeps its place and size in RestoreBounds.
        Dim normal As Rectangle = If(Me.WindowState = FormWindowState.Minimized, Me.RestoreBounds, Me.Bounds)
        Form2_Top = normal.Top              ' フォームの見え位置
        Form2_Left = normal.Left
        Form2_Height = normal.Height        ' フォームの大きさ
        Form2_Width = normal.Width

        fileName5 = strPath + "Form2_posi.ini"
        ' Output mode replaces the previous ini file.
        FileOpen(fileNo5, fileName5, OpenMode.Output)
        PrintLine(fileNo5, "Form2_Top=" & Form2_Top)
        PrintLine(fileNo5, "Form2_Left=" & Form2_Left)
        PrintLine(fileNo5, "Form2_Height=" & Form2_Height)
        PrintLine(fileNo5, "Form2_Width=" & Form2_Width)
        FileClose(fileNo5)

    End Sub

    ''' <summary>
    ''' Row header cell painted with every part except the focus cue.
    ''' </summary>
    Public Class dgvRowHeaderCell
        Inherits DataGridViewRowHeaderCell
        Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.All And Not DataGridViewPaintParts.Focus)
        End Sub
    End Class
    ''' <summary>
    ''' Column header cell painted with every part except the focus cue.
    ''' </summary>
    Public Class dgvColumnHeaderCell
        Inherits DataGridViewColumnHeaderCell
        Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.All And Not DataGridViewPaintParts.Focus)
        End Sub
    End Class
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing ends ShowDialog, so Form1 goes on; FormClosing saves the position first.
        Me.Close()
    End Sub

    Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs on every close, including the Exit menu, so the bounds are saved before the form
        ' goes away.
        save_posi_Form()
    End Sub
End Class
