''' <summary>
''' Converts a Hamlog QSO log into an ADIF text file with one line per contact. read_mas_sub loads
''' three lookup tables into parallel lists. conv_hdb_to_adif opens the log through the Hamlog DLL
''' and reads each record's fields into hdb_dat, turning the date and time into UTC digits.
''' get_Continent_DXCCno_sub then sets the continent, DXCC number and QSL flags, and
''' conv_hdb_to_adif_sub picks the band before Write_adif prints the line. The steps pass data
''' through module-level fields rather than parameters, so Write_adif_clear must run at the start of
''' each record and the lookup lists must be filled before conversion.
''' </summary>
Module Hamlog
    ''' <summary>
    ''' Holds the trimmed text of the current record's fields 1 to 16; the read loop never writes
    ''' index 0 or 17.
    ''' </summary>
    Private hdb_dat(17) As String   ' 使用数=17あり 

    Public ymd_utc, hhmm_utc As String
    Public ymd_jst, hhmm_jst As String
    Public qsl_r As String
    Public yyyy_h_utc, mm_h_utc, dd_h_utc, hhmm_h_utc As String
    Public yyyy_h_utc_s, mm_h_utc_s, dd_h_utc_s, hhmm_h_utc_s As String
    Public yyyy_h_utc_e, mm_h_utc_e, dd_h_utc_e, hhmm_h_utc_e As String
    Public ymd_utc_a, hhmm_utc_a As String
    Public ymd_utc_s_val, ymd_utc_e_val, ymd_utc_val As Integer
    Public hdb_out_hani As String
    Public satellite_rmks As String
    Public satellite_name_txt_ary() As String
    Public satellite_name_txt_rec As Integer
    Public index1, index2, index3, index4, index5 As Integer

    Public mode_flag As Integer
    Public rec As Integer
    Public ProgressBar1_fp As Integer
    Public rec_end As Integer
    Private Vsd As Integer
    Private Vrecno As Integer
    Public f As String
    Private c As Integer
    Private cc As Integer
    Private sc As Integer
    Private key_, get_calls As String
    Private cc_mae As Integer
    Private Hamlog_dx0_path As String
    Private Hamlog_hdb_path As String
    Private Hamlog_mst_path As String
    Private OnlineDXCC_qsl_need_ary() As String
    Private OnlineDXCC_qsl_need_ary_rec As Integer
    Public str, str1, str2, str3 As String
    Public continent As String
    Public DXCCno As String
    Public qsl_rcvd_mark As String
    ''' <summary>
    ''' Each list holds the marks from qsl_rcvd_mark.csv for one kind of receipt;
    ''' get_Continent_DXCCno_sub matches the record's mark against them.
    ''' </summary>
    Public lotw_qsl_rcvd_mark_ary_csv As New List(Of String)
    Public paper_qsl_rcvd_mark_ary_csv As New List(Of String)
    Public paper_lotw_qsl_rcvd_mark_ary_csv As New List(Of String)
    Public lotw_qsl_rcvd As String
    Public paper_qsl_rcvd As String
    Public paper_lotw_qsl_rcvd As String
    ''' <summary>
    ''' Each is the last index of its table, which is the line count minus one, so an empty file
    ''' gives -1.
    ''' </summary>
    Private ary_csv_rec, ary_mas_rec As Integer
    ''' <summary>
    ''' These are two pairs of parallel lists: the same index in each pair belongs to one table
    ''' line, so the position of a code gives its continent or DXCC number.
    ''' </summary>
    Public thw_code_ary_csv As New List(Of String)
    Public continent_ary_csv As New List(Of String)
    Public thw_code_ary_mas As New List(Of String)
    Public dxcc_no_ary_mas As New List(Of String)
    Sub conv_hdb_to_adif()

        SetDbsShare(1)                      'Ｈａｍｌｏｇ.mdf オープン時の設定
        InitHamlogDLL()                     'DLL 内 オープン設定
        ' Receives each field from THWVB_ReadBuffer; the value 1000 passed with it is the same
        ' capacity.
        Dim sb As New System.Text.StringBuilder(1000)

        fileName2 = out_fileName


        'オープン
        FileOpen(fileNo2, fileName2, OpenMode.Output)

        ' Everything before the <EOH> tag is the ADIF header, which readers treat as free text.
        PrintLine(fileNo2, "<ADIF_VER:1>3")
        PrintLine(fileNo2, "ADIF Export from hamlog2adif.exe   Version " & AppVersion)
        PrintLine(fileNo2, "Internet:  http://www.logconv.example/")
        PrintLine(fileNo2, "e-mail to: author@logconv.example")
        PrintLine(fileNo2, "<EOH>")
        PrintLine(fileNo2, "")


        OpenStatus = HamlogOpen(ThreadSlot1, hamlogpath, 0)                          '「Hamlog mdf」のオープン指定 
        ' Finally releases the log, the DLL and the output file even when a record throws.
        Try
            Form1.ProgressBar1.Minimum = 1
            ' Minimum 1 and Maximum recno match the values recPos and ProgressBar1_fp take, so
            ' setting Value stays in range.
            Form1.ProgressBar1.Maximum = recno
            ProgressBar1_fp = 1

            For recPos As Integer = 1 To recno

                Call Write_adif_clear()

                Form1.Label6.Text = "Hamlog.hdb 読み込み中 ．．．．．      " & recPos & " / " & recno
                Form1.Label6.ForeColor = Color.Green
                Form1.Label6.Refresh()

                ReadStatus = THW_read(ThreadSlot1, recPos, 2)                            'ＴＨＷファイル を読み込む 
                ' Only fields 1 to 16 are read; fNullCut and Trim turn each buffer into plain text
                ' before it is stored.
                For i As Integer = 1 To 16
                    THWVB_ReadBuffer(sb, 1000, ThreadSlot1, i)
                    tmp = sb.ToString()
                    hdb_dat(i) = Trim(fNullCut(tmp))
                Next

                Calls_c = hdb_dat(1)
                ymd_c = hdb_dat(2)
                hhmm_c = hdb_dat(3)
                his_c = hdb_dat(4)
                my_c = hdb_dat(5)
                freq_c = hdb_dat(6)
                mode_c = hdb_dat(7)
                code_c = hdb_dat(8)
                ' Field 10 is the QSL field; field 9 is not copied.
                qsl_c = hdb_dat(10)

                ' Padding with spaces makes Mid return a space rather than an empty string when
                ' the field is shorter than three characters, for example "J" gives " ".
                qsl_rcvd_mark = Mid(qsl_c & "   ", 3, 1)
                mode_flag = 0
                ' mode_flag is 1 only for these six exact mode names and 0 for every other mode.
                Select Case mode_c
                    Case "JT65" : mode_flag = 1
                    Case "JT65A" : mode_flag = 1
                    Case "JT9" : mode_flag = 1
                    Case "JT10" : mode_flag = 1
                    Case "T10" : mode_flag = 1
                    Case "FT8" : mode_flag = 1
                End Select

                ' Two-digit years above 50 are read as 19xx and the rest as 20xx, for example "98"
                ' gives 1998 and "23" gives 2023; only yy_c is used afterwards.
                Dim tmp1() As String = Split(hdb_dat(2), "/")
                If Val(tmp1(0)) > 50 Then
                    tmp1(0) = "19" & tmp1(0)
                    yy_c = "19"
                Else
                    tmp1(0) = "20" & tmp1(0)
                    yy_c = "20"
                End If
                ' A time ending in J is Japan time and goes through JST_to_UTC; any other time is
                ' taken as UTC, so "20" & "23/04/30" gives "20230430" and "23:30U" gives "2330U"
                ' until the U is removed below.
                If Right(hdb_dat(3), 1) = "J" Then
                    ymd_jst = yy_c & hdb_dat(2)
                    hhmm_jst = Left(hdb_dat(3), 5)
                    JST_to_UTC()
                Else
                    ymd_utc = yy_c & ymd_c
                    ymd_utc = Replace(ymd_utc, "/", "")
                    hhmm_utc = hhmm_c
                    hhmm_utc = Replace(hhmm_utc, ":", "")
                End If


                ' JST_to_UTC returns its date with slashes and its time with a colon, so stripping
                ' both here makes both paths give yyyymmdd and hhmm; the trailing U of a UTC time
                ' is removed too.
                ymd_utc = Replace(ymd_utc, "/", "")
                hhmm_utc = Replace(hhmm_utc, ":", "")
                hhmm_utc = Replace(hhmm_utc, "U", "")

                calls_chk = Calls_c
                Call Check_JA_or_DX_sub()
                ' Check_JA_or_DX_sub reads calls_chk and sets MyCheck_fp; a positive result
                ' replaces the record's code with "500A" before the table lookup.
                If MyCheck_fp > 0 Then
                    code_c = "500A"
                End If

                Call get_Continent_DXCCno_sub()
                Call conv_hdb_to_adif_sub()

                Form1.ProgressBar1.Value = ProgressBar1_fp
                ProgressBar1_fp = ProgressBar1_fp + 1
            Next
        Finally
            HamlogClose(ThreadSlot1, 0)
            DoneHamlogDLL()
            SetDbsShare(0)

            FileClose(fileNo2)
        End Try

        Form1.Label6.Text = ""
        Form1.Label6.Refresh()

        Form1.Label5.Text = "ＡＤＩＦ出力完了"
        Form1.Label5.ForeColor = Color.Blue
        Form1.Label5.Refresh()

        Form1.ProgressBar1.Value = Form1.ProgressBar1.Minimum
    End Sub

    ''' <summary>
    ''' Expects ymd_jst as yyyy/mm/dd and hhmm_jst as hh:mm; adding ":00" gives the three parts the
    ''' split needs. A date or time that does not exist makes the DateTime constructor throw.
    ''' </summary>
    Public Sub JST_to_UTC()
        Dim ymd_num(3) As Integer
        Dim d As DateTime
        Dim hms_num(3) As Integer

        Dim ymd() As String = Split(ymd_jst, "/")
        ymd_num(0) = Val(ymd(0))
        ymd_num(1) = Val(ymd(1))
        ymd_num(2) = Val(ymd(2))
        Dim hms() As String = Split(hhmm_jst & ":" & "00", ":")
        hms_num(0) = Val(hms(0))
        hms_num(1) = Val(hms(1))
        hms_num(2) = Val(hms(2))

        d = New DateTime(ymd_num(0), ymd_num(1), ymd_num(2), hms_num(0), hms_num(1), hms_num(2))
        ' Japan time is UTC+9 with no daylight saving, whatever the machine's zone; for example,
        ' 2023/05/01 08:30 becomes 2023/04/30 23:30 and the date moves back a day.
        Dim d2 As DateTime = d.AddHours(-9)
        ' Output keeps its separators; the caller strips them afterwards.
        ymd_utc = Format(d2, "yyyy/MM/dd")
        hhmm_utc = Format(d2, "HH:mm")
    End Sub

    ''' <summary>
    ''' A slash in the frequency marks a satellite pair. Each side is given a label by range: 28–30
    ''' MHz is 29, 140–146 MHz is 145 and 430–450 MHz is 432. Any other frequency goes through
    ''' freq_to_band.
    ''' </summary>
    Public Sub conv_hdb_to_adif_sub()
        If InStr(hdb_dat(6), "/") > 0 Then
            satellite_flag = 1
            Dim freq_() As String = Split(hdb_dat(6), "/")
            freq_l = freq_(0)
            freq_r = freq_(1)
            If Val(freq_l) >= 28 And Val(freq_l) <= 30 Then freq_l_s = "29"
            If Val(freq_l) >= 140 And Val(freq_l) <= 146 Then freq_l_s = "145"
            If Val(freq_l) >= 430 And Val(freq_l) <= 450 Then freq_l_s = "432"

            If Val(freq_r) >= 28 And Val(freq_r) <= 30 Then freq_r_s = "29"
            If Val(freq_r) >= 140 And Val(freq_r) <= 146 Then freq_r_s = "145"
            If Val(freq_r) >= 430 And Val(freq_r) <= 450 Then freq_r_s = "432"

            ' Only these three pairings set bands; for example "145.9/29.4" gives 2M and 10M. Any
            ' other pair leaves both bands empty, as Write_adif_clear left them.
            If freq_l_s = "145" And freq_r_s = "29" Then
                band_sat = "2M"
                band_rx = "10M"
            ElseIf freq_l_s = "432" And freq_r_s = "145" Then
                band_sat = "70CM"
                band_rx = "2M"
            ElseIf freq_l_s = "145" And freq_r_s = "432" Then
                band_sat = "2M"
                band_rx = "70CM"
            End If
        Else
            freq_to_band()
        End If

        Call Write_adif()
    End Sub

    ''' <summary>
    ''' Maps the MHz value to an ADIF band name and a nominal frequency using inclusive ranges; for
    ''' example 7.074 gives 40M and "7". Values in the gaps, such as 5 or 60, and text that Val
    ''' reads as 0 give empty strings.
    ''' </summary>
    Public Sub freq_to_band()
        Dim freq_1 As Double
        freq_1 = Val(freq_c)

        If freq_1 >= 0.135 And freq_1 <= 0.138 Then
            band_c = "2200M"
            freq_ = "0.135"

        ElseIf freq_1 >= 0.472 And freq_1 <= 0.479 Then
            band_c = "630M"
            freq_ = "0.475"

        ElseIf freq_1 >= 1 And freq_1 <= 2 Then
            band_c = "160M"
            freq_ = "1.9"

        ElseIf freq_1 >= 3 And freq_1 <= 4 Then
            band_c = "80M"
            freq_ = "3.5"

        ElseIf freq_1 >= 7 And freq_1 <= 8 Then
            band_c = "40M"
            freq_ = "7"

        ElseIf freq_1 >= 10 And freq_1 <= 11 Then
            band_c = "30M"
            freq_ = "10"

        ElseIf freq_1 >= 14 And freq_1 <= 15 Then
            band_c = "20M"
            freq_ = "14"

        ElseIf freq_1 >= 18 And freq_1 <= 19 Then
            band_c = "17M"
            freq_ = "18"

        ElseIf freq_1 >= 21 And freq_1 <= 22 Then
            band_c = "15M"
            freq_ = "21"

        ElseIf freq_1 >= 24 And freq_1 <= 25 Then
            band_c = "12M"
            freq_ = "24"

        ElseIf freq_1 >= 28 And freq_1 <= 30 Then
            band_c = "10M"
            freq_ = "28"

        ElseIf freq_1 >= 50 And freq_1 <= 54 Then          'new 2010.02.10
            band_c = "6M"
            freq_ = "50"

        ElseIf freq_1 >= 144 And freq_1 <= 146 Then
            band_c = "2M"
            freq_ = "144"

        ElseIf freq_1 >= 430 And freq_1 <= 440 Then
            band_c = "70CM"
            freq_ = "430"

        ElseIf freq_1 >= 1200 And freq_1 <= 1300 Then
            band_c = "23CM"
            freq_ = "1200"

        ElseIf freq_1 >= 2300 And freq_1 <= 2450 Then
            band_c = "13CM"
            freq_ = "2400"

        ElseIf freq_1 >= 5600 And freq_1 <= 5850 Then
            band_c = "6CM"
            freq_ = "5600"

        ElseIf freq_1 >= 10000 And freq_1 <= 10250 Then
            band_c = "3CM"
            freq_ = "10100"

        Else

            band_c = ""
            freq_ = ""
        End If
    End Sub

    ''' <summary>
    ''' Loads the three tables from strPath. The lists are only ever appended to, so a second call
    ''' adds duplicates, and IndexOf still returns the first match.
    ''' </summary>
    Sub read_mas_sub()

        'hdb 変換表 thw_code ファイル呼び出し 
        FilePointer1 = 0
        fileName4 = strPath & "cty_dir.csv"
        Using sr As New System.IO.StreamReader _
                (fileName4, System.Text.Encoding.Default)
            Do While sr.Peek() <> -1
                tmp = sr.ReadLine()
                ' (setting) 行を , で分割する
                Dim column() As String = tmp.Split(New String() {","}, _
                                System.StringSplitOptions.None)

                ' Takes the third and sixth fields of each line, so every line needs at least six
                ' comma-separated fields.
                Buffer1 = Trim(column(2))
                Buffer2 = Trim(column(5))
                thw_code_ary_csv.Add(Buffer1)
                continent_ary_csv.Add(Buffer2)

                FilePointer1 = FilePointer1 + 1
            Loop
        End Using
        ary_csv_rec = FilePointer1 - 1

        'hdb 変換表 thw_code ファイル呼び出し 
        FilePointer2 = 0
        fileName4 = strPath & "ctydat2thwcode.mas"
        Using sr2 As New System.IO.StreamReader _
                    (fileName4, System.Text.Encoding.Default)
            Do While sr2.Peek() <> -1
                tmp = sr2.ReadLine()
                ' (setting) 行を , で分割する
                Dim column() As String = tmp.Split(New String() {","}, _
                                System.StringSplitOptions.None)

                ' Takes the second and third fields, so every line needs at least three.
                Buffer1 = Trim(column(1))      'thw_code
                Buffer2 = Trim(column(2))      'dxcc_no
                thw_code_ary_mas.Add(Buffer1)
                dxcc_no_ary_mas.Add(Buffer2)
                FilePointer2 = FilePointer2 + 1
            Loop
        End Using
        ary_mas_rec = FilePointer2 - 1

        'フラグ パスファイルから 変換表呼び出し 
        Using sr3 As New System.IO.StreamReader _
            (strPath & "qsl_rcvd_mark.csv", System.Text.Encoding.Default)

            Do While sr3.Peek() <> -1
                tmp = sr3.ReadLine()
                ' (setting) 行を , で分割する
                Dim column() As String = tmp.Split(New String() {","},
                            System.StringSplitOptions.None)
                Buffer1 = Trim(column(0))
                Buffer2 = Trim(column(1))
                Buffer3 = Trim(column(2))
                ' A mark whose second column is set counts as paper, and one whose third column is
                ' set counts as LoTW. A mark with both set goes into all three lists, and a line
                ' with neither is skipped.
                If Buffer2 <> "" And Buffer3 = "" Then
                    paper_qsl_rcvd_mark_ary_csv.Add(Buffer1)

                ElseIf Buffer2 = "" And Buffer3 <> "" Then
                    lotw_qsl_rcvd_mark_ary_csv.Add(Buffer1)

                ElseIf Buffer2 <> "" And Buffer3 <> "" Then
                    paper_qsl_rcvd_mark_ary_csv.Add(Buffer1)
                    lotw_qsl_rcvd_mark_ary_csv.Add(Buffer1)
                    paper_lotw_qsl_rcvd_mark_ary_csv.Add(Buffer1)

                End If
            Loop
        End Using

    End Sub

    ''' <summary>
    ''' Writes each field as &lt;NAME:length&gt;value with the length taken from Len. QSO_DATE
    ''' always declares 8, so ymd_utc must be yyyymmdd, such as 20230430.
    ''' </summary>
    Public Sub Write_adif()

        CALL_a = "<CALL:" & Len(Calls_c).ToString & ">" & Calls_c & " "
        QSO_DATE_a = "<QSO_DATE:8>" & ymd_utc & " "
        TIME_ON_a = "<TIME_ON:" & Len(hhmm_utc).ToString & ">" & hhmm_utc & " "
        RST_SENT_a = "<RST_SENT:" & Len(his_c).ToString & ">" & his_c & " "
        RST_RCVD_a = "<RST_RCVD:" & Len(my_c).ToString & ">" & my_c & " "

        BAND_a = "<BAND:" & Len(band_c).ToString & ">" & band_c & " "
        ' A satellite pair gives its uplink band as BAND and its downlink band as BAND_RX.
        If satellite_flag = 1 Then
            BAND_a = "<BAND:" & Len(band_sat).ToString & ">" & band_sat & " "
            BAND_RX_a = "<BAND_RX:" & Len(band_rx).ToString & ">" & band_rx & " "
        End If
        FREQ_a = "<FREQ:" & Len(freq_c).ToString & ">" & freq_c & " "
        MODE_a = "<MODE:" & Len(mode_c).ToString & ">" & mode_c & " "

        DXCC_a = "<DXCC:" & Len(DXCCno).ToString & ">" & DXCCno & " "
        CONT_a = "<CONT:" & Len(continent).ToString & ">" & continent & " "

        ' When both flags are N no branch matches and QSL_RCVD_a stays empty from
        ' Write_adif_clear, so the line carries no QSL tags.
        If paper_qsl_rcvd = "Y" And lotw_qsl_rcvd = "N" Then
            QSL_RCVD_a = "<QSL_RCVD:1>Y  <LOTW_QSL_RCVD:1>N "
        ElseIf paper_qsl_rcvd = "N" And lotw_qsl_rcvd = "Y" Then
            QSL_RCVD_a = "<QSL_RCVD:1>N  <LOTW_QSL_RCVD:1>Y "
        ElseIf paper_qsl_rcvd = "Y" And lotw_qsl_rcvd = "Y" Then
            QSL_RCVD_a = "<QSL_RCVD:1>Y  <LOTW_QSL_RCVD:1>Y "
        End If

        adif_tmp1 = CALL_a & QSO_DATE_a & TIME_ON_a & RST_SENT_a & RST_RCVD_a
        ' BAND_RX_a is empty unless the record is a satellite pair.
        adif_tmp2 = BAND_a & BAND_RX_a & FREQ_a & MODE_a
        adif_tmp3 = DXCC_a & CONT_a & QSL_RCVD_a & "<EOR>"

        PrintLine(fileNo2, adif_tmp1 & adif_tmp2 & adif_tmp3)
    End Sub

    ''' <summary>
    ''' Resets every per-record output. Without it, a record whose table lookup or band mapping
    ''' finds nothing would carry the previous record's values.
    ''' </summary>
    Public Sub Write_adif_clear()

        CALL_a = ""
        ymd_utc_a = ""
        hhmm_utc_a = ""
        BAND_a = ""
        FREQ_a = ""
        MODE_a = ""
        QSO_DATE_a = ""
        TIME_ON_a = ""
        RST_RCVD_a = ""
        RST_SENT_a = ""
        COMMENT_a = ""
        FREQ_RX_a = ""
        BAND_RX_a = ""
        SAT_NAME_a = ""
        PROP_MODE_a = ""
        satellite_flag = 0
        band_c = ""
        band_sat = ""
        band_rx = ""
        freq_l_s = ""
        freq_r_s = ""
        continent = ""
        DXCCno = ""
        QSL_RCVD_a = ""
        DXCC_a = ""
        CONT_a = ""
    End Sub

    ''' <summary>
    ''' IndexOf needs an exact, case-sensitive match and uses the first one. On a miss, continent
    ''' and DXCCno keep the empty values set by Write_adif_clear.
    ''' </summary>
    Sub get_Continent_DXCCno_sub()


        index1 = thw_code_ary_csv.IndexOf(code_c)   'continent
        If index1 >= 0 Then
            continent = continent_ary_csv(index1)
        End If

        index2 = thw_code_ary_mas.IndexOf(code_c)   'DXCC番号
        If index2 >= 0 Then
            DXCCno = dxcc_no_ary_mas(index2)
        End If

        ' The three checks run in order and a later match overrides an earlier one. A mark in only
        ' the LoTW list ends N/Y, and a mark with both columns set is in all three lists and ends
        ' Y/Y.
        paper_qsl_rcvd = "N"
        lotw_qsl_rcvd = "N"

        index3 = paper_qsl_rcvd_mark_ary_csv.IndexOf(qsl_rcvd_mark)   'QSL card 
        If index3 >= 0 Then
            paper_qsl_rcvd = "Y"
            lotw_qsl_rcvd = "N"
        End If

        index4 = lotw_qsl_rcvd_mark_ary_csv.IndexOf(qsl_rcvd_mark)   'QSL card 
        If index4 >= 0 Then
            paper_qsl_rcvd = "N"
            lotw_qsl_rcvd = "Y"
        End If

        index5 = paper_lotw_qsl_rcvd_mark_ary_csv.IndexOf(qsl_rcvd_mark)   'QSL card 
        If index5 >= 0 Then
            paper_qsl_rcvd = "Y"
            lotw_qsl_rcvd = "Y"
        End If

    End Sub
End Module
