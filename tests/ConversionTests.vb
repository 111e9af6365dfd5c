''' <summary>
''' 変換: the ADIF export of Form1.Button2, and the rules it rests on.
''' </summary>
<TestFixture>
Public Class ConversionTests
    Inherits ProgramTest

    ''' <summary>
    ''' Saves the made log's path with ini_write so that Form1 finds it on Show, writes both lookup
    ''' tables and the QSL mark table into the program folder, runs 変換 (Button2), and returns the
    ''' lines of the Hamlog.adi it wrote.
    ''' </summary>
    Private Function Convert(ParamArray records()() As String) As String()
        hamlogpath = MakeLog(records)
        ini_write()
        File.WriteAllLines(ProgramFile("cty_dir.csv"), {",,500A,,,AS", ",,K,,,NA"})
        File.WriteAllLines(ProgramFile("ctydat2thwcode.mas"), {"JA,500A,339", "K,K,291"})
        ' Each mark row gives the paper and LoTW columns: "*" sets paper only, "L" sets LoTW only,
        ' "B" sets both, and "U" sets neither.
        File.WriteAllLines(ProgramFile("qsl_rcvd_mark.csv"), {"mark,paper,LoTW", "*,*,", "L, ,*", "B,*,*", "U, , "})
        Form1.Show()
        Form1.Button2.PerformClick()
        ' Label5 shows this text once the export has finished, so the file read next is the
        ' complete one.
        Assert.That(Form1.Label5.Text, Iz.EqualTo("ＡＤＩＦ出力完了"))
        Return File.ReadAllLines(ProgramFile("Hamlog.adi"))
    End Function

    <Test>
    Public Sub ConvertWritesTheWholeAdif()
        ' The records cover JST and UTC times, both centuries, marks that set or leave out the QSL
        ' fields, a code missing from both tables, and a split frequency.
        Dim adif = Convert({"JA1ABC", "23/05/01", "08:30J", "599", "579", "7.025", "CW", "100", "PM95", "J *"},
                           {"W1AW", "23/05/01", "23:30U", "599", "599", "14.074", "FT8", "K", "FN31", "JEL"},
                           {"VK2XX", "23/05/02", "10:05U", "59", "59", "144.2", "SSB", "VK", "QF56", "JEB"},
                           {"8N1AQ", "98/12/31", "23:59J", "59", "59", "432.1", "FM", "100", "PM95", "JEU"},
                           {"JS6XYZ", "23/05/03", "09:00J", "59", "59", "1.9", "CW", "100", "PL36", "J"},
                           {"JA1SAT", "23/05/04", "12:00U", "59", "59", "145/29", "SSB", "100", "PM95", "J"})
        ' "08:30J" on 23/05/01 is JST, and 9 hours back it becomes 2330 on 20230430; "U" times
        ' stay as given. Marks "U" and a field with no mark write no QSL fields at all. Code "VK"
        ' is missing from the tables, so DXCC and CONT are written empty with length 0. The
        ' Japanese calls have code 100, which neither table holds, and still get 339 and AS from
        ' the 500A rows. "145/29" gives BAND 2M and BAND_RX 10M and stays as FREQ.
        Assert.That(adif, Iz.EqualTo({
            "<ADIF_VER:1>3",
            "ADIF Export from hamlog2adif.exe   Version 0.01",
            "Internet:  http://www.logconv.example/",
            "e-mail to: author@logconv.example",
            "<EOH>",
            "",
            "<CALL:6>JA1ABC <QSO_DATE:8>20230430 <TIME_ON:4>2330 <RST_SENT:3>599 <RST_RCVD:3>579 <BAND:3>40M <FREQ:5>7.025 <MODE:2>CW <DXCC:3>339 <CONT:2>AS <QSL_RCVD:1>Y  <LOTW_QSL_RCVD:1>N <EOR>",
            "<CALL:4>W1AW <QSO_DATE:8>20230501 <TIME_ON:4>2330 <RST_SENT:3>599 <RST_RCVD:3>599 <BAND:3>20M <FREQ:6>14.074 <MODE:3>FT8 <DXCC:3>291 <CONT:2>NA <QSL_RCVD:1>N  <LOTW_QSL_RCVD:1>Y <EOR>",
            "<CALL:5>VK2XX <QSO_DATE:8>20230502 <TIME_ON:4>1005 <RST_SENT:2>59 <RST_RCVD:2>59 <BAND:2>2M <FREQ:5>144.2 <MODE:3>SSB <DXCC:0> <CONT:0> <QSL_RCVD:1>Y  <LOTW_QSL_RCVD:1>Y <EOR>",
            "<CALL:5>8N1AQ <QSO_DATE:8>19981231 <TIME_ON:4>1459 <RST_SENT:2>59 <RST_RCVD:2>59 <BAND:4>70CM <FREQ:5>432.1 <MODE:2>FM <DXCC:3>339 <CONT:2>AS <EOR>",
            "<CALL:6>JS6XYZ <QSO_DATE:8>20230503 <TIME_ON:4>0000 <RST_SENT:2>59 <RST_RCVD:2>59 <BAND:4>160M <FREQ:3>1.9 <MODE:2>CW <DXCC:3>339 <CONT:2>AS <EOR>",
            "<CALL:6>JA1SAT <QSO_DATE:8>20230504 <TIME_ON:4>1200 <RST_SENT:2>59 <RST_RCVD:2>59 <BAND:2>2M <BAND_RX:3>10M <FREQ:6>145/29 <MODE:3>SSB <DXCC:3>339 <CONT:2>AS <EOR>"}))
    End Sub

    <Test>
    Public Sub TwoDigitYearsUpTo50AreThisCentury()
        Dim adif = Convert({"W1AW", "50/01/02", "12:00U", "599", "599", "14.074", "CW", "K", "FN31", "J"},
                           {"W1AW", "51/01/02", "12:00U", "599", "599", "14.074", "CW", "K", "FN31", "J"})
        ' Year 50 is still read as 2050, while 51 is read as 1951.
        Assert.That(adif(6), Does.Contain("<QSO_DATE:8>20500102 "))
        Assert.That(adif(7), Does.Contain("<QSO_DATE:8>19510102 "))
    End Sub

    <Test>
    Public Sub BandRangesIncludeTheirEdgesAndLeaveGapsEmpty()
        Dim bands As New Dictionary(Of String, String)
        For Each frequency In {"0.135", "0.138", "0.139", "5", "7", "8", "8.5", "440", "441"}
            ' Clearing band_c first means an empty result for a gap can't be a band left over from
            ' the frequency before.
            band_c = ""
            freq_c = frequency
            freq_to_band()
            bands(frequency) = band_c
        Next
        ' 0.135 and 0.138 are both edges of 2200M, and 7 and 8 are both edges of 40M. The values
        ' 0.139, 5, 8.5 and 441 fall between ranges and get no band.
        Assert.That(bands, Iz.EqualTo(New Dictionary(Of String, String) From {
            {"0.135", "2200M"}, {"0.138", "2200M"}, {"0.139", ""}, {"5", ""}, {"7", "40M"}, {"8", "40M"}, {"8.5", ""}, {"440", "70CM"}, {"441", ""}}))
    End Sub

    <Test>
    Public Sub JapaneseCallsAre7JTo7N8JTo8NOrJAToJSAndADigit()
        Dim japanese As New List(Of String)
        ' JT, 7I and 8O lie just outside the letter ranges. JAA1B fails because its third
        ' character is not a digit.
        For Each callSign In {"7J1ABC", "7N4XYZ", "8J1A", "8N3ZZ", "JA1ABC", "JS6XYZ", "W1AW", "JT1ABC", "7I1ABC", "8O1ABC", "JAA1B"}
            calls_chk = callSign
            Check_JA_or_DX_sub()
            ' A positive MyCheck_fp marks a call as Japanese.
            If MyCheck_fp > 0 Then japanese.Add(callSign)
        Next
        Assert.That(japanese, Iz.EqualTo({"7J1ABC", "7N4XYZ", "8J1A", "8N3ZZ", "JA1ABC", "JS6XYZ"}))
    End Sub
End Class
