' Holds program-wide state: the startup folder, settings loaded by ini_read, conversion and
' scratch buffers, counters and file numbers. It declares the DBF and index handle structures with
' fixed marshalled layouts, and the native entry points of THW2VBNET.dll and Hamlog50.dll that
' fill or read them. The helpers work on this state: read_hdb_rec counts the records of the file
' named by hamlogpath into recno, Check_JA_or_DX_sub classifies calls_chk into MyCheck_fp, and
' fStrCut and fNullCut shape strings to fixed Shift_JIS widths or cut native text at its null.
Option Explicit On

Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Module Module1

#Region "Fuctions & Declare"
    'ver & hamlog パスの保持
    Public get_ver As String
    ''' <summary>
    ''' Ends with a backslash so a bare file name can be appended directly, as IniFile.vb does with
    ''' hamlog2adif.ini.
    ''' </summary>
    Public strPath As String = Application.StartupPath & "\"
    ''' <summary>
    ''' Written to the ini file by ini_write; ini_read puts the stored value into get_ver rather
    ''' than overwriting this one.
    ''' </summary>
    Public AppVersion As String = "0.01"

    'for hamlog2adif
    Public Const KAKUNIN_NO As Integer = 16

    'DBF
    Public ReadStatus As Integer 'DB ReadData
    Public OpenStatus As Integer 'DB ReadData
    Public MessageCode As Integer 'databox
    Public DupCheck As Integer
    Public TimeCheck As Integer
    Public Inid As Integer    '現在のタブの番号
    Public RecordNo As Integer    '現在のレコード番号
    Public recno As Integer 'データファイル内の現在のレコード
    Public success As Integer
    Public datastring As String
    Public index As Integer


    'Hamlog50.dll

    'DLLのTHW2VBNET.dllと共有する時は、すべての構造型宣言をDLL側に合わせて宣言しなければ成りません。
    'DBF header
    Structure DbfHandle
        ''' <summary>
        ''' MarshalAs with SizeConst lays each array inline, and a VB Structure is marshalled with
        ''' sequential layout, so field order and sizes must match what dbf_open in Hamlog50.dll
        ''' expects.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4), VBFixedArray(4)> Public lupdt() As Byte
        Public Rcount As Int32
        Public hsize As Int32
        Public recnm As Int32
        Public fHdl As Int32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260), VBFixedArray(260)> Public Temp() As Byte
        ''' <summary>
        ''' Array fields of a Structure start as Nothing, so Initialize must run before they are
        ''' used; ReDim takes an upper bound, so each array gets one element more than its
        ''' SizeConst, e.g. Temp gets 261.
        ''' </summary>
        Public Sub Initialize()
            ReDim lupdt(4)
            ReDim Temp(260)
        End Sub
    End Structure

    'ThHamLog
    Structure TThLog
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3927), VBFixedArray(3927)> Public Qso() As Byte
        '3928バイトの構造体の宣言については、配列で行う事とする。
        Public Sub Initialize()
            ReDim Qso(3927)
        End Sub
    End Structure

    'index file header
    Structure IdxHandle
        ''' <summary>
        ''' Filled by idx_open and handed back to idx_close by reference, so this layout must match
        ''' the native index handle.
        ''' </summary>
        Public p As Int32
        Public fHdl As Int32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260), VBFixedArray(260)> Public Temp() As Byte
        Public Sub Initialize()
            ReDim Temp(260)
        End Sub
    End Structure

    'JccgMaster
    Structure JccgMasBuffer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=55), VBFixedArray(55)> Public buff() As Byte
        'JccgMaster構造体に関しては、実質DBFファイルの行なので配列で宣言することとする。
        Public Sub Initialize()
            ReDim buff(55)
        End Sub
    End Structure


    Public DbfHandleVar As DbfHandle
    Public log As TThLog
    Public THindx As IdxHandle
    Public JccgMasVar As JccgMasBuffer

    Public Const IsQSOdata As Int32 = 16

    ' // THW Dll 呼び出し[VB.net用 API disarration]

    Public readbuffer As New StringBuilder(1000)


    Public strBuffer As New StringBuilder

    ' Handle
    Public ThreadSlot1 As Integer = 0
    ''' <summary>
    ''' ThreadSlot1 and ThreadSlot2 are distinct handle numbers for the THW2VBNET calls;
    ''' THWVB_CopyBuffer takes a destination and a source handle, so two different values let one
    ''' buffer be copied into the other.
    ''' </summary>
    Public ThreadSlot2 As Integer = 1

    Private hdb_dat(17) As String
    Public LineCount As Integer = 0

#End Region

#Region "for file"
    'for string
    Public output_only_new As String
    Public Status As Short
    Public Param As String
    Public in_file As String
    Public in_file_hdb As String
    Public in_file_adi As String
    Public in_file_disp As String
    Public out_file As String
    ''' <summary>
    ''' FreeFile runs once at module initialization and returns the lowest unused number; with no
    ''' file opened between these initializers each call returns the same value, so the offsets give
    ''' eight consecutive numbers, e.g. 1 to 8, which are not rechecked later.
    ''' </summary>
    Public fileNo1 As Integer = FreeFile()
    Public fileNo2 As Integer = FreeFile() + 1
    Public fileNo3 As Integer = FreeFile() + 2
    Public fileNo4 As Integer = FreeFile() + 3
    Public fileNo5 As Integer = FreeFile() + 4
    Public fileNo6 As Integer = FreeFile() + 5
    Public fileNo7 As Integer = FreeFile() + 6
    Public fileNo8 As Integer = FreeFile() + 7
    Public Pending_flag As Integer
    Public today_str As String ' today
    Public QSL_rcvd_str As String
    Public in_file_hdb_rec As Integer
    Public in_file_adi_rec As Integer
    Public NO_read_Hamlog_hdb_flag As Integer

    Public file_type As String

    Public hamlogpath As String
    Public out_fileName As String
    Public adif_tmp1 As String
    Public adif_tmp2 As String
    Public adif_tmp3 As String
    Public adif_tmp4 As String
    Public adif_tmp5 As String
    Public adif_tmp6 As String

    Public buf As String
    Public freq_c As String
    Public freq_r As String
    Public freq_l As String
    Public mode_c As String
    Public mode As String
    Public band As String
    Public band_c As String
    Public band_rx As String
    Public qsl_c As String
    Public cty As String
    Public dxcc As String

    Public CALL_a As String
    Public BAND_a As String
    Public FREQ_a As String
    Public MODE_a As String
    Public QSO_DATE_a As String
    Public TIME_ON_a As String
    Public RST_RCVD_a As String
    Public RST_SENT_a As String
    Public COMMENT_a As String
    Public FREQ_RX_a As String
    Public BAND_RX_a As String
    Public SAT_NAME_a As String
    Public PROP_MODE_a As String
    Public QSL_RCVD_a As String
    Public DXCC_a As String
    Public CONT_a As String

#End Region

#Region "for Extended-information"

    'for Extension-information
    Public rmks_ As String
    Public date_c As String
    Public Buffer1 As String
    Public Buffer2 As String
    Public Buffer3 As String
    Public Buffer4 As String
    Public ReturnCode As Integer

    Public fileName1 As String
    Public fileName2 As String
    Public fileName3 As String
    Public fileName4 As String
    Public fileName5 As String
    Public fileName6 As String
    Public fileName7 As String
    Public fileName8 As String

    Public tmp As String
    Public ScratchText0 As String
    Public ScratchText1 As String
    Public ScratchText2 As String
    Public ScratchText3 As String
    Public ScratchText4 As String
    Public ScratchText5 As String
    Public ScratchText6 As String
    Public ScratchText7 As String
    Public ScratchText8 As String
    Public ScratchText9 As String
    Public CounterI As Integer
    Public CounterJ As Integer
    Public freq_l_s As String
    Public bbuf1 As String
    Public freq_r_s As String
    Public bbuf2 As String
    Public bbuf3 As String
    Public bbuf4 As String
    Public Buffer5 As String
    Public Buffer6 As String
    Public bbuf5 As String
    Public bbuf6 As String

    Public FilePointer As Integer

    ''' <summary>
    ''' Both bounds are inclusive, so this holds 346 rows of 26 columns; LoTW_app_mas_ary below has
    ''' 346 rows of 6.
    ''' </summary>
    Public Matrix_ary(345, 25) As String
    Public Matrix_ary_rec As Integer

    Public LoTW_app_mas_ary(345, 5) As String
    Public LoTW_app_mas_ary_rec As Integer

    Public search_THW_index_call_flag As Integer

    Public band_fp_ary(20) As String
    Public mode_fp_ary(10) As String

    Public FilePointer0 As Integer
    Public FilePointer1 As Integer
    Public FilePointer2 As Integer
    Public FilePointer3 As Integer
    Public FilePointer4 As Integer
    Public FilePointer5 As Integer
    Public FilePointer6 As Integer
    Public GroupPointer0 As Integer
    Public GroupPointer1 As Integer
    Public GroupPointer2 As Integer
    Public GroupPointer3 As Integer
    Public GroupPointer4 As Integer
    Public HeaderPointer0 As Integer
    Public HeaderPointer1 As Integer
    Public HeaderPointer2 As Integer
    Public HeaderPointer3 As Integer
    Public HeaderPointer4 As Integer
#End Region

#Region "for Cabrillo"
    'for Cabrillo
    Public Calls_c As String
    Public ymd_c As String
    Public hhmm_c As String
    Public yy_c As String
    Public his_c As String
    Public my_c As String

    Public call_c As String
    Public code_c As String
    Public time_c As String
    Public rmks1_c As String
    Public rmks2_c As String

#End Region

    Public qsl_rcvd_c As String
    Public dxcc_c As String
    Public entity_name As String
    Public calls_ As String
    Public calls As String
    '2006.03.05
    Public dxcc_no As String
    Public mng As String
    Public rmks1_buf As String
    Public rmks2_buf As String

    Public band_sat As String

    '////////////////////////////////////////////////////////////////////////////
#Region "for ExtBox_Form and adif"
    'for ExtBox_Form
    Public rmks1 As String
    Public rmks2 As String
    Public rmks As String
    Public satellite_name As String
    Public satellite_name2 As String
    Public freq As String
    Public freq_ As String
    Public band_ As String
    Public mode_ As String
    Public rmks_tmp As String

#End Region


    '/////////////////////////////////////////////////////////////////////////////
    Public satellite_flag As Integer
    Public satellite_flag2 As Integer

#Region "Function"


    Public Declare Function InitHamlogDLL Lib "THW2VBNET.dll" Alias "InitHamlogDLL" () As Integer
    Public Declare Sub DoneHamlogDLL Lib "THW2VBNET.dll" Alias "DoneHamlogDLL" ()
    ''' <summary>
    ''' Declare marshals strings as ANSI and LPStr states it explicitly: the file name reaches the
    ''' DLL as a null-terminated single-byte string.
    ''' </summary>
    Public Declare Function HamlogOpen Lib "THW2VBNET.dll" Alias "HamlogOpen" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal f As String, ByVal v As Integer) As Integer
    Public Declare Sub HamlogClose Lib "THW2VBNET.dll" Alias "HamlogClose" (ByVal handle As Integer, ByVal i As Integer)

    ''' <summary>
    ''' m is ByRef so the DLL can write a value back into the caller's variable; the i of THW_append
    ''' works the same way.
    ''' </summary>
    Public Declare Function THW_update Lib "THW2VBNET.dll" Alias "THW_update" (ByVal handle1 As Integer, ByVal handle2 As Integer, ByVal r As Integer, ByVal p As Integer, ByRef m As Integer) As Integer
    Public Declare Function THW_read Lib "THW2VBNET.dll" Alias "THW_read" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_append Lib "THW2VBNET.dll" Alias "THW_append" (ByVal handle As Integer, ByVal n As Integer, ByRef i As Integer) As Integer
    Public Declare Function THW_skip Lib "THW2VBNET.dll" Alias "THW_skip" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_seek Lib "THW2VBNET.dll" Alias "THW_seek" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal s As String, ByVal i As Integer) As Integer
    Public Declare Function THW_top Lib "THW2VBNET.dll" Alias "THW_top" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_btm Lib "THW2VBNET.dll" Alias "THW_btm" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_flush Lib "THW2VBNET.dll" Alias "THW_flush" (ByVal handle As Integer) As Integer

    Public Declare Function dbf_read_Master Lib "THW2VBNET.dll" Alias "dbf_read_Master" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    ''' <summary>
    ''' Shares its name with the Hamlog50.dll dbf_rcount below; the parameter lists differ, so VB
    ''' picks by argument types and the call in read_hdb_rec, passing a DbfHandle, binds to the
    ''' Hamlog50.dll one.
    ''' </summary>
    Public Declare Function dbf_rcount Lib "THW2VBNET.dll" Alias "dbf_rcount" (ByVal handle As Integer, ByVal isQSO As Boolean) As Integer


    ''' <summary>
    ''' For a StringBuilder the marshaler sizes the native buffer from its capacity and copies the
    ''' text back after the call, so buffersize should not exceed the capacity of the builder
    ''' passed, such as 1000 for readbuffer.
    ''' </summary>
    Public Declare Function THWVB_ReadBuffer Lib "THW2VBNET.dll" Alias "THWVB_ReadBuffer" (<MarshalAs(UnmanagedType.LPStr)> ByVal s As StringBuilder, ByVal buffersize As Integer, ByVal handle As Integer, ByVal index As Integer) As Integer
    Public Declare Function THWVB_SetBuffer Lib "THW2VBNET.dll" Alias "THWVB_SetBuffer" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal s As String, ByVal i As Short) As Integer
    Public Declare Function THWVB_CopyBuffer Lib "THW2VBNET.dll" Alias "THWVB_CopyBuffer" (ByVal handle_dst As Integer, ByVal handle_src As Integer) As Integer


    Public Declare Function THWVB_ReadMasterBuffer Lib "THW2VBNET.dll" Alias "THWVB_ReadMasterBuffer" (<MarshalAs(UnmanagedType.LPStr)> ByVal s As StringBuilder, ByVal buffersize As Integer, ByVal handle As Integer, ByVal index As Integer) As Integer


    Public Declare Function MakeIndex Lib "Hamlog50.dll" Alias "MakeIndex" (ByVal s As String, ByVal k As String, ByVal i As String) As Integer
    Public Declare Function idx_open Lib "Hamlog50.dll" Alias "idx_open" (ByVal s As String, ByRef p As IdxHandle) As Integer
    Public Declare Sub idx_close Lib "Hamlog50.dll" Alias "idx_close" (ByRef p As IdxHandle)
    Public Declare Function dbf_open Lib "Hamlog50.dll" Alias "dbf_open" (ByVal s As String, ByRef d As DbfHandle) As Integer
    Public Declare Sub dbf_close Lib "Hamlog50.dll" Alias "dbf_close" (ByRef d As DbfHandle)
    Public Declare Function dbf_rcount Lib "Hamlog50.dll" Alias "dbf_rcount" (ByRef d As DbfHandle) As Integer
    Public Declare Function SetDbsShare Lib "Hamlog50.dll" Alias "SetDbsShare" (ByVal i As Integer) As Boolean

    Public Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal milliseconds As Integer)

    Public rec_no_1st As Int32
    Public rec_no_last As Int32
    Public rec_no_next As Int32
    Public hdb_1st_Nr As Int32
    Public hdb_last_Nr As Int32
    Public hdb_1st_Date As String
    Public hdb_last_Date As String

    ''' <summary>
    ''' This file sets only Option Explicit, so comparisons with this Object, such as MyCheck =
    ''' True, compile as late-bound unless Option Strict is turned on for the project.
    ''' </summary>
    Public MyCheck As Object
    Public MyCheck_fp As Long
    Public calls_chk As String

    ''' <summary>
    ''' Returns Mystring padded or cut to exactly nLen bytes in Shift_JIS, where most Japanese
    ''' characters take 2 bytes; Nothing, an empty string or nLen below 1 first replace the input
    ''' with "---- ".
    ''' </summary>
    Public Function fStrCut(ByVal Mystring As String, ByVal nLen As Integer) As String
        Dim sjis As System.Text.Encoding
        Dim myData As String
        Dim buf As Byte()
        Dim MyLen As Integer

        If Mystring Is Nothing Then Mystring = "---- "
        If nLen < 1 Or Mystring.Length < 1 Then Mystring = "---- "

        ' 文字列を Shift JIS に変換する.
        sjis = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' 文字数を調査
        MyLen = sjis.GetByteCount(Mystring)

        ' PadRight counts characters, so the width is reduced by the extra bytes of double-byte
        ' characters: nLen 6 and a 2-character string of 4 bytes gives 6 - (4 - 2) = 4 characters,
        ' the 2 characters plus 2 spaces, 6 bytes.
        If MyLen <= nLen Then
            '//ブランクを符加
            Mystring = Mystring.PadRight(nLen - (MyLen - Mystring.Length), " "c)
            Return Mystring
        End If
        '配列に変換
        buf = sjis.GetBytes(Mystring)

        '配列の数値を変換
        myData = sjis.GetString(buf, 0, nLen)

        ' Cutting after nLen bytes can split a double-byte character; when the decoded text ends
        ' in a null or "・", the last byte is dropped and a space appended instead, so a genuine
        ' trailing "・" at the cut is replaced too.
        If myData.EndsWith(vbNullChar) Or myData.EndsWith("・") Then
            myData = sjis.GetString(buf, 0, nLen - 1) & " "
        End If

        ' 結果を返す.
        Return myData
    End Function

    ''' <summary>
    ''' Returns the text before the first null, e.g. "ABC" &amp; Chr(0) &amp; "xx" gives "ABC"; text
    ''' without a null, and Nothing, come back as passed, and the ByRef argument is left unchanged.
    ''' </summary>
    Public Function fNullCut(ByRef myString As String) As String
        Dim MyData As String
        Dim nullPos As Integer = InStr(myString, Chr(0))
        If nullPos > 0 Then
            MyData = Microsoft.VisualBasic.Left(myString, nullPos - 1)
        Else
            MyData = myString
        End If
        Return MyData
    End Function

    ''' <summary>
    ''' Opens the DBF file named by hamlogpath, so ini_read or another assignment must set it first;
    ''' the dbf_open result goes into OpenStatus and the record count into recno, and the handle is
    ''' closed before returning.
    ''' </summary>
    Public Sub read_hdb_rec()
        OpenStatus = dbf_open(hamlogpath, DbfHandleVar)
        recno = dbf_rcount(DbfHandleVar) ' レコードのカウントを調べる
        dbf_close(DbfHandleVar)
    End Sub

    ''' <summary>
    ''' Sets MyCheck_fp to the number of patterns calls_chk matches; the three patterns start with
    ''' different characters, so the result is 0 or 1: "JA1ABC" and "7K1ABC" give 1, while "JT1ABC"
    ''' gives 0 because T lies outside A to S.
    ''' </summary>
    Public Sub Check_JA_or_DX_sub()
        MyCheck_fp = 0

        ' In Like, # matches one digit, [J-N] one character in that range and * any remainder, so
        ' a match needs at least three characters; under the default Option Compare Binary the
        ' match is case-sensitive.
        MyCheck = calls_chk Like "7[J-N]#*"
        If MyCheck = True Then
            MyCheck_fp = MyCheck_fp + 1
        End If

        MyCheck = calls_chk Like "8[J-N]#*"
        If MyCheck = True Then
            MyCheck_fp = MyCheck_fp + 1
        End If

        MyCheck = calls_chk Like "J[A-S]#*"
        If MyCheck = True Then
            MyCheck_fp = MyCheck_fp + 1
        End If
    End Sub
#End Region
End Module
