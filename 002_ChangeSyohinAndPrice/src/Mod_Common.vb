' Shared helpers for the whole program: rounding, string and date conversion, Shift_JIS byte
' handling, SQL fragment builders, INI access, a holiday calendar, phone-number hyphenation, and
' system-setting and backup routines. The SQL builders compare the global g_strDataSource with the
' Access data source name and emit Access syntax on a match and SQL Server syntax otherwise.
' Database routines typically create their own clsDB, open it, read through an OdbcDataReader and
' close both in Finally. The holiday checks rebuild a sorted month list on every call. The backup
' routine first loads g_strBackUpPass and the system name, which together fix its output folder.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Public Module Mod_Common

    ''' <summary>
    ''' Chooses the conversion GF_TypeChangeSQL emits. TypeLng becomes CLng on Access but the same
    ''' CONVERT(int, ...) as TypeInt on SQL Server, so on that side the two members give identical
    ''' text.
    ''' </summary>
    Public Enum TypeConvertEnum
        TypeInt = 0
        TypeStr = 1
        TypeLng = 2
        TypeDate = 3
    End Enum

    Public Enum BackupWay
        Daily = 0
        Monthly = 1
        PriceChange = 2
        PointCalc = 3
    End Enum

    ''' <summary>
    ''' Win32 INI writer: stores lpString under key lpKeyName in section lpAppName of lpFileName,
    ''' creating the section or file when absent. GS_WriteTextFile calls it and discards the
    ''' returned success flag.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="WritePrivateProfileString")> _
    Public Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Win32 INI reader: copies the key's value, or lpDefault when the section or key is missing,
    ''' into lpReturnedString and truncates it to nSize characters including the terminator.
    ''' GFStr_ReadTextFile and GF_ToolFileRead pass the builder's Capacity as nSize.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto)> _
    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Returns the key's value parsed as an integer, or nDefault when the section or key is
    ''' missing.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileInt", CharSet:=CharSet.Auto)> _
    Public Function GetPrivateProfileInt(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    End Function

    '    ' ドライブの種類
    '    '
    '    ' 【備考】
    '    '   Win32APIの定数値とは異なるが、
    '    '   Win9x系の定数値と一致しているので修正なし
    Public Enum DRIVETYPE
        ''' <summary>
        ''' The members carry the integer codes that GetDriveType below returns, so its result can
        ''' be compared with them directly, for example 3 with DRIVE_FIXED.
        ''' </summary>
        DRIVE_UNKNOWN = 0
        DRIVE_NO_ROOT_DIR = 1
        DRIVE_REMOVABLE = 2
        DRIVE_FIXED = 3
        DRIVE_REMOTE = 4
        DRIVE_CDROM = 5
        DRIVE_RAMDISK = 6
    End Enum

    '    ' ドライブの種類の取得
    <DllImport("KERNEL32.DLL", EntryPoint:="GetDriveType", CharSet:=CharSet.Auto)> _
    Public Function GetDriveType(<MarshalAs(UnmanagedType.LPTStr)> ByVal nDrive As String) As Integer
    End Function

    ''' <summary>
    ''' Process-handle calls: a handle from OpenProcess can be waited on with WaitForSingleObject
    ''' and queried with GetExitCodeProcess, and it must then be released with CloseHandle. Sleep
    ''' pauses the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Long, ByVal bInheritHandle As Long, ByVal dwProcessId As Long) As Long
    Public Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Long, ByVal dwMilliseconds As Long) As Long
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long
    Public Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    '---------------------------------------------------------------
    'Sub/Function : GFLng_Fraction
    'Overview     : 端数処理
    'Argument     : arg1 - 対象値
    '               arg2 - 1:四捨五入 2:切捨て 3:切り上げ
    'Return       : 処理後(long)
    '---------------------------------------------------------------
    Public Function GFLng_Fraction(ByVal dblValue As Double, ByVal strKbn As String) As Long

        Dim lngReturn As Long

        ' strKbn is compared numerically with 1, 2 and 3. Any other number leaves lngReturn at 0,
        ' so the function then returns 0.
        Select Case strKbn
            Case 1
                ' Rounds half away from zero: 2.5 becomes Fix(3.0) = 3, -2.5 becomes Fix(-3.0) =
                ' -3, and 2.4 gives Fix(2.9) = 2.
                lngReturn = Fix(dblValue + (0.5 * Math.Sign(dblValue)))
            Case 2
                ' Fix drops the fraction toward zero, so 2.9 gives 2 and -2.9 gives -2.
                lngReturn = Fix(dblValue)
            Case 3
                ' Rounds up away from zero. For 2.1, Int(-2.1) = -3 times -1 gives 3; for -2.1,
                ' Int(-2.1) = -3 times 1 gives -3. A whole number such as 4 stays 4, and 0 gives 0
                ' because Sign(0) is 0.
                lngReturn = Int(Math.Abs(dblValue) * -1) * (Math.Sign(dblValue) * -1)
        End Select

        GFLng_Fraction = lngReturn

    End Function

    '---------------------------------------------------------------
    'Sub/Function : GF_RoundOff
    'Overview     : 端数処理
    'Argument     : arg1 - 対象値
    '               arg2 - 少数桁数
    'Return       : 端数処理後値
    '---------------------------------------------------------------
    Public Function GF_RoundOff(ByVal in_dValue As Double, ByVal in_iDigits As Integer) As Double
        ' 引数チェックは主処理で実施
        Dim dRate As Double

        ' dRate moves the wanted digits in front of the decimal point. 2 digits gives 100, and a
        ' negative count such as -1 gives 0.1, which rounds to tens, so 1234 becomes 1230.
        dRate = 10 ^ in_iDigits
        ' Both branches round half away from zero. With 1 digit, 1.25 is Floor(12.5 + 0.5) / 10 =
        ' 1.3 and -1.25 is Ceiling(-12.5 - 0.5) / 10 = -1.3. Zero falls into the second branch and
        ' stays 0.
        If in_dValue > 0 Then
            ' 0より大
            GF_RoundOff = System.Math.Floor(in_dValue * dRate + 0.5) / dRate
        Else
            ' 0より小
            GF_RoundOff = System.Math.Ceiling(in_dValue * dRate - 0.5) / dRate
        End If

    End Function
    '---------------------------------------------------------------
    'Sub/Function : GFStr_Left
    'Overview     : 文字列を左から何文字か返す関数
    'Argument     : arg1 - 対象の値
    '               arg2 - 取り出す文字数
    'Return       : 文字列(string)
    '---------------------------------------------------------------
    Public Function GFStr_Left(ByVal strValue As String, ByVal lngCnt As Long) As String
        ' Left returns the whole string when lngCnt exceeds its length and an empty string for
        ' Nothing. lngCnt is narrowed to Integer, and a negative count raises an exception.
        GFStr_Left = Left(strValue, lngCnt)
    End Function

    '---------------------------------------------------------------
    'Sub/Function : GFStr_Right
    'Overview     : 文字列を右から何文字か返す関数
    'Argument     : arg1 - 対象の値
    '               arg2 - 取り出す文字数
    'Return       : 文字列(string)
    '---------------------------------------------------------------
    Public Function GFStr_Right(ByVal strValue As String, ByVal lngCnt As Long) As String
        ' Right follows the same rules as Left but counts from the end, so Right("ABCDE", 2) gives
        ' "DE".
        GFStr_Right = Right(strValue, lngCnt)
    End Function

    '---------------------------------------------------------------
    'Sub/Function : GFStr_ZeroToNull
    'Overview     : 数値の0ならnullに置換、他は入力値をそのまま返す。
    'Argument     : arg1 - 対象の数値
    'Return       : 文字列(string)
    '---------------------------------------------------------------
    Public Function GFStr_ZeroToNull(ByVal intValue As Integer) As String
        '0ならnull、そうでなければ返送する時に文字列に変換
        GFStr_ZeroToNull = If(intValue = 0, "", intValue)
    End Function

    '---------------------------------------------------------------
    'Sub/Function : GFStr_ZeroToNull
    'Overview     : 文字列の0ならnullに置換、他は入力値をそのまま返す。
    'Argument     : arg1 - 対象の値
    'Return       : 文字列(string)
    '---------------------------------------------------------------
    Public Function GFStr_ZeroToNull(ByVal strValue As String) As String
        ' Only the exact text "0" is blanked; "00", " 0" and "0.0" are returned unchanged.
        If strValue = "0" Then strValue = ""
        GFStr_ZeroToNull = strValue
    End Function

    '---------------------------------------------------------------
    'Sub/Function : GS_NullToIIf
    'Overview     : 対象オブジェクトがnullの場合、指定値に置換する
    '               オブジェクト汎用
    'Argument     : arg1 - 対象の値
    '               arg2 - nullの場合に返答する値
    'Return       : 対象オブジェクト or arg2の値
    '---------------------------------------------------------------    
    Public Function GS_NullToIIf(objCheckObj As Object, objFalsePart As Object) As Object

        ' IIf evaluates both arguments. Only a database null (DBNull) is replaced, so a Nothing
        ' argument comes back as Nothing. Nullable reader columns in this module are read through
        ' it with a default such as 0 or "".
        GS_NullToIIf = IIf(IsDBNull(objCheckObj), objFalsePart, objCheckObj)

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_IntToDate
    'Overview     : 日付の整数を日付型へ変換
    'Argument     : in_intchange - 日付整数型 日付型へ変換したいデータ
    'Return       : 日付型
    '--------------------------------------------------------------------
    Public Function GF_IntToDate(ByVal intChange As Integer) As Date

        Dim datChange As Date
        Dim strChange As String
        Dim intCnt As Integer

        ' strChange holds the digits, e.g. 20240315 or 202403. A value of any length other than 6
        ' or 8 ends in the Case Else branch below.
        strChange = CStr(intChange)

        ' Any value whose first four digits are 9999, such as 999999 or 99991231, maps to
        ' 9999/12/31 before its length is checked.
        If Microsoft.VisualBasic.Left(strChange, 4) = "9999" Then
            GF_IntToDate = "9999/12/31"
            Exit Function
        End If

        ' Six digits are read as YYYYMM and get day 01, so 202403 becomes 2024/03/01. Eight digits
        ' are read as YYYYMMDD, so 20240315 becomes 2024/03/15.
        Select Case Microsoft.VisualBasic.Len(strChange)
            Case 6
                strChange = Microsoft.VisualBasic.Left(strChange, 4) + "/" + Microsoft.VisualBasic.Mid(strChange, 5) + "/01"
            Case 8
                strChange = Microsoft.VisualBasic.Left(strChange, 4) + "/" + Microsoft.VisualBasic.Mid(strChange, 5, 2) + "/" + Microsoft.VisualBasic.Mid(strChange, 7)
            Case Else
                ' Nothing for a Date is the default Date value, which GF_DateToInt turns back into
                ' 0.
                GF_IntToDate = Nothing
                Exit Function
        End Select

        '整数を日付型へ変換
        If IsDate(strChange) Then
            '日付型へ変換できた場合
        Else
            '日付型へ変換できなかった場合
            intCnt = PF_MonthEnd(Microsoft.VisualBasic.Left(intChange, 6))
            ' Reached for an impossible day in an 8-digit value. 20240231 gives 2024/02/31, which
            ' fails IsDate; PF_MonthEnd("202402") returns 29, and the first seven characters
            ' 2024/02 plus /29 clamp it to the month's last day.
            strChange = Microsoft.VisualBasic.Left(strChange, 7) + "/" + CStr(intCnt)
        End If
        ' A month outside 1 to 12 makes PF_MonthEnd return 0, which gives text such as 2024/13/0,
        ' and this CDate then raises an exception to the caller.
        GF_IntToDate = CDate(strChange)
    End Function

    '--------------------------------------------------------------------
    'Sub/Function : PF_MonthEnd
    'Overview     : 月の最終日を返す
    'Argument     : strSetYM--処理年月(YYYYMM)
    'Return       : 月末日
    'Memo         : GF_IntToDateから呼び出し
    '--------------------------------------------------------------------
    Private Function PF_MonthEnd(ByVal strSetYM As String) As Integer
        Dim i, j As Integer
        Try
            ' Builds the first of the month to check the YYYYMM text and to split out the month
            ' and year. If the text is not a date, Exit Function returns the Integer default 0.
            i = Month(CDate(Mid(strSetYM, 1, 4) & "/" & Mid(strSetYM, 5, 2) & "/01"))
            j = Year(CDate(Mid(strSetYM, 1, 4) & "/" & Mid(strSetYM, 5, 2) & "/01"))
        Catch ex As Exception
            Exit Function
        End Try

        Select Case i
            Case 1, 3, 5, 7, 8, 10, 12
                PF_MonthEnd = 31
            Case 4, 6, 9, 11
                PF_MonthEnd = 30
            Case 2
                ' Gregorian leap rule: 2024 gives 29; 1900 gives 28 because it divides by 100;
                ' 2000 gives 29 because it divides by 400.
                If ((j Mod 4 = 0) And (j Mod 100 <> 0)) Or (j Mod 400 = 0) Then
                    PF_MonthEnd = 29
                Else
                    PF_MonthEnd = 28
                End If
        End Select
        Exit Function
    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_DateToInt
    'Overview     : 日付型を整数型へ変換
    'Argument     : dteChange - 日付型 処理日付
    '               intChange - 施行該当フラグ
    'Return       : 年月日整数データ
    '--------------------------------------------------------------------
    Public Function GF_DateToInt(ByVal dteChange As Date, ByVal enuYMD As Mod_Const.enuChangeYMD) As Integer

        Dim strChange As String = ""
        Dim chk As String

        ' CStr of a Date with no date part, such as the default value, gives only the time. The
        ' text 0:00:00 is taken as unset and returns 0.
        chk = CStr(dteChange)
        If chk = "0:00:00" Then
            '未設定の場合、0を返す
            GF_DateToInt = 0
            Exit Function
        End If

        ' For 2024-03-05, ChangeYYYYMM gives 202403, ChangeYYYYMMDD gives 20240305, ChangeYYYY
        ' gives 2024 and ChangeMM gives 3, because the text "03" passes through CInt below.
        Select Case enuYMD
            '施行年月
            Case Mod_Const.enuChangeYMD.ChangeYYYYMM
                ' Year 9999 short-circuits to 999999, and to 99999999 in the next case.
                ' GF_IntToDate maps such values back to 9999/12/31.
                If Year(dteChange) = "9999" Then
                    GF_DateToInt = "999999"
                    Exit Function
                Else
                    strChange = Year(dteChange)
                    strChange = strChange & Format(DatePart("m", dteChange), "00")
                End If
                '年月日
            Case Mod_Const.enuChangeYMD.ChangeYYYYMMDD
                If Year(dteChange) = "9999" Then
                    GF_DateToInt = "99999999"
                    Exit Function
                Else
                    strChange = Year(dteChange)
                    strChange = strChange & Format(DatePart("m", dteChange), "00")
                    strChange = strChange & Format(DatePart("d", dteChange), "00")
                End If
                '年
            Case Mod_Const.enuChangeYMD.ChangeYYYY
                strChange = Year(dteChange)
                '月
            Case Mod_Const.enuChangeYMD.ChangeMM
                strChange = Format(DatePart("m", dteChange), "00")
        End Select

        ' An enuYMD value not handled above leaves strChange empty, and CInt of empty text raises
        ' an exception.
        GF_DateToInt = CInt(strChange)

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_GetWeekDay
    'Overview     : 曜日を返送
    'Argument     : datYMD - 処理日付型
    '               enuViewType - 表示形式
    'Return       : 曜日の文字列
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetWeekDay(ByVal datYMD As Date, Optional enuViewType As Mod_Const.enuWeekdayType = enuWeekdayType.WEEKDAY_TYPE_NONE) As String

        Dim strWeekName As String

        ' With vbSunday, Weekday numbers the days from Sunday as 1 to Saturday as 7, and the cases
        ' map them to single kanji.
        Select Case Weekday(datYMD, vbSunday)
            Case 1 : strWeekName = "日"
            Case 2 : strWeekName = "月"
            Case 3 : strWeekName = "火"
            Case 4 : strWeekName = "水"
            Case 5 : strWeekName = "木"
            Case 6 : strWeekName = "金"
            Case 7 : strWeekName = "土"
            Case Else : strWeekName = ""
        End Select

        ' For a Monday the result is the kanji alone by default. WEEKDAY_TYPE_KAKKO wraps it in
        ' parentheses, and WEEKDAY_TYPE_FULL follows it with the word for weekday.
        Select Case enuViewType
                '() 付き
            Case Mod_Const.enuWeekdayType.WEEKDAY_TYPE_KAKKO
                strWeekName = "(" & strWeekName & ")"

                '曜日付き
            Case Mod_Const.enuWeekdayType.WEEKDAY_TYPE_FULL
                strWeekName = strWeekName & "曜日"

                '文字のみ
            Case Mod_Const.enuWeekdayType.WEEKDAY_TYPE_NONE

        End Select

        GF_GetWeekDay = strWeekName

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_ChkNumberOnly
    'Overview     : 数値のみに制限
    'Argument     : chrKeyCode - 入力された文字
    'Return       : 許可する文字 / Nothing
    '--------------------------------------------------------------------
    Public Function GF_ChkNumberOnly(ByVal chrKeyCode As Char) As Char

        '数字とバックスペース以外の時は、イベントをキャンセルする
        If Asc(chrKeyCode) < 48 Or Asc(chrKeyCode) > 57 Then
            ' Codes 48 to 57 are the digits 0 to 9, and 8 is Backspace. Every other key returns
            ' Nothing, which as a Char is the zero character, so the caller can cancel the key
            ' press when it receives that.
            If Asc(chrKeyCode) = 8 Then Return chrKeyCode

            'KeyPressEventArgsのイベントをキャンセルする(Handled = true / False)
            Return Nothing

        Else
            Return chrKeyCode
        End If

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_AddSpaceNumber
    'Overview     : 指定されたバイト数に満たない場合に頭にスペースをいれ、指定バイト数に合わせる
    'Argument     : strValue --> 値
    '               intByte --> バイト数
    'Return       : 変更された値
    '--------------------------------------------------------------------
    Public Function GF_AddSpaceNumber(ByVal strValue As String, ByVal intByte As Integer) As String
        Dim intLen As Integer = 0
        Dim intSpaceCnt As Integer = 0
        Dim strReturnStr As String = ""

        intLen = Len(strValue)
        ' The shortfall is counted in characters by Len, not in bytes, so a double-byte character
        ' counts as one. "12" at width 5 gets three spaces ("   12"). A value longer than intByte
        ' gives Space a negative count, which raises an exception.
        intSpaceCnt = intByte - intLen
        strReturnStr = Space(intSpaceCnt) & strValue

        Return strReturnStr
    End Function

    '-------------------------------------------------------------------------------
    '　　機能：テキストおよび全角文字の切り出し
    '　引数  ：str  In     本当のデータ
    '　　　  ：Start   In     切り出し開始位置
    '　　　  ：Length  In     切り出し文字数
    '　　　  ：out_ LastMojiCheck In       最後の1バイト欠け文字のチェック（一文字中２バイトの最後１バイトがかけていた場合 True)
    '　戻り値：指定位置からの指定文字数
    '-------------------------------------------------------------------------------
    Public Function MidB(ByVal str As String, _
                    ByVal Start As Integer, _
                    ByVal Length As Integer, _
                    ByRef out_LastMojiCheck As Boolean) As String
        '機能：テキスト、全角文字の切り出し
        Dim octets() As Byte
        ' Empty input returns at once and leaves out_LastMojiCheck as the caller set it. The
        ' negative-length return below does the same.
        If str = "" Then Return ""
        Dim sjistbl As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' lastmoji is the number of Shift_JIS bytes from Start to the end. "AあB" is 4 bytes
        ' because あ takes 2, so Start 2 leaves 3.
        Dim lastmoji As Integer = sjistbl.GetByteCount(str) - Start + 1
        ' A Length of 0 means "to the end", and a Length that runs past the end is clamped to
        ' lastmoji.
        If Length = 0 OrElse Length > lastmoji Then Length = lastmoji
        ' A Start two or more bytes past the end makes lastmoji, and so Length, negative, and the
        ' result is empty.
        If Length < 0 Then Return ""
        Dim cut As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
        'ストリングを配列にコピーして、文字コードを取得する
        octets = CType(Array.CreateInstance(GetType(Byte), Length), Byte())
        ' Start is 1-based, so Start - 1 is the byte offset. Copying raw bytes can split a
        ' double-byte character at either end of the range.
        Array.Copy(cut.GetBytes(str), Start - 1, octets, 0, Length)

        Dim sStr As String = cut.GetString(octets)
        Dim lastmoji2 As Integer = sjistbl.GetByteCount(sStr)

        ' If the decoded text re-encodes to exactly one byte more than was copied, the last
        ' character is taken to be a half-cut double-byte one; it is dropped and the flag is set.
        ' With "AあB", Start 1 and Length 2, the copy holds A plus only the first byte of あ.
        If Length = lastmoji2 - 1 Then
            out_LastMojiCheck = True
            Return sStr.Substring(0, sStr.Length - 1)
        Else
            out_LastMojiCheck = False
            Return sStr
        End If

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_InsertCrLf
    'Overview     : 設定値によりCR/LFの挿入を行う
    'Argument     : strData  --> 加工対象の文字列
    '               intBytes --> 改行を挿入するバイト数
    'Return       : String   --> 加工された編集後文字列
    '--------------------------------------------------------------------
    Public Function GF_InsertCrLf(ByVal strData As String, ByVal intBytes As Integer) As String
        Dim intByteCount As Integer
        Dim sb As New System.Text.StringBuilder()
        Dim strTmp As String

        For i As Integer = 0 To strData.Length - 1
            strTmp = strData.Substring(i, 1)
            sb.Append(strTmp)
            ' Each character's Shift_JIS byte count is added to the running total: 1 for ASCII,
            ' and 2 for full-width kana and kanji.
            intByteCount += System.Text.Encoding.GetEncoding("shift-jis").GetByteCount(strTmp)
            ' A break follows the character that makes the count reach or pass intBytes, so a line
            ' can run one byte over. "Aあい" at 2 bytes gives A (1), あ (3, break), い (2, break), and
            ' the result is "Aあ", CRLF, "い".
            If intBytes <= intByteCount Then
                sb.Append(vbCrLf)
                intByteCount = 0
            End If
        Next
        ' The final break is removed so the text does not end on an empty line. This can also
        ' strip a CRLF that strData itself ended with.
        If sb.ToString().EndsWith(vbCrLf) Then
            sb.Length = sb.Length - vbCrLf.Length
        End If
        Return sb.ToString()
    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GS_ListItemAllChecked
    'Overview     : リストボックス全チェック
    'Argument     : value --> 設定するチェックボックスの状態
    '               objListBox --> 対象のリストボックス
    'Return       : なし
    '--------------------------------------------------------------------
    Public Sub GS_ListItemAllChecked(ByVal value As CheckState, ByRef objListBox As CheckedListBox)
        For i As Integer = 0 To objListBox.Items.Count - 1
            objListBox.SetItemCheckState(i, value)
        Next
    End Sub

    '--------------------------------------------------------------------
    'Sub/Function : GF_FindDisplayMemberForListBox
    'Overview     : 対象のコントロールのデータソースから値を探してデータを返す
    'Argument     : in_ListBox --> 対象のリストボックス
    '               in_ValueMemberName --> バリューメンバー値
    '               in_DisplayMemberName --> 表示メンバー値
    '               value --> 値
    'Return       : 一致した値の表示メンバーの値を返す
    '--------------------------------------------------------------------
    Public Function GF_FindDisplayMemberForListBox(ByVal in_ListBox As ListBox, ByVal in_ValueMemberName As String, ByVal in_DisplayMemberName As String, ByVal value As String) As Object
        Dim i As Integer
        Dim dtTemp As DataTable
        Dim conditionValue As Object

        ' The DataSource must be a DataTable or Nothing. With Nothing the lookup returns
        ' DBNull.Value without searching.
        dtTemp = in_ListBox.DataSource

        If dtTemp Is Nothing Then
            Return DBNull.Value
        End If

        For i = 0 To dtTemp.Rows.Count - 1
            conditionValue = dtTemp.Rows(i).Item(in_ValueMemberName)
            ' String.Equals(Object) is true only when the cell also holds a String with the same
            ' text, so a numeric ValueMember cell holding 5 does not match value "5". The first
            ' matching row wins.
            If value.Equals(conditionValue) Then
                Return dtTemp.Rows(i)(in_DisplayMemberName)
            End If
        Next

        ' No match, including an empty table, also returns DBNull.Value, so callers can test the
        ' result with IsDBNull.
        Return DBNull.Value

    End Function
    '--------------------------------------------------------------------
    'Sub/Function : GF_FindDisplayMember
    'Overview     : 対象のコントロールのデータソースから値を探してデータを返す
    'Argument     : in_Combo --> 対象のコンボ
    '               in_ValueMemberName --> バリューメンバー値
    '               in_DisplayMemberName --> 表示メンバー値
    '               value --> 値
    'Return       : 一致した値の表示メンバーの値を返す
    '--------------------------------------------------------------------
    Public Function GF_FindDisplayMember(ByVal in_Combo As ComboBox, ByVal in_ValueMemberName As String, ByVal in_DisplayMemberName As String, ByVal value As String) As Object
        Dim i As Integer
        Dim dtTemp As DataTable
        Dim conditionValue As Object

        ' Same lookup as GF_FindDisplayMemberForListBox, applied to a ComboBox data source, with
        ' the same String.Equals matching and DBNull.Value when nothing matches.
        dtTemp = in_Combo.DataSource

        If dtTemp Is Nothing Then
            Return DBNull.Value
        End If

        For i = 0 To dtTemp.Rows.Count - 1
            conditionValue = dtTemp.Rows(i).Item(in_ValueMemberName)
            If value.Equals(conditionValue) Then
                Return dtTemp.Rows(i)(in_DisplayMemberName)
            End If
        Next

        Return DBNull.Value

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Get_Simebi
    'Overview     : 締日コンボボックスセット
    'Argument     : ComboBox--締日抽出
    '               strYYYYMM--年月
    'Return       : True/False
    '----------------------------------------------------------------------
    Public Function GF_Get_Simebi(ByVal strYYYYMM As String, _
                                  ByRef ComboBox As ObbeMex.SVCombo) As Boolean

        Dim db As New clsDB
        Dim strCreate As String = ""
        Dim strValMemb As String = ""
        Dim strDispMemb As String = ""
        GF_Get_Simebi = True

        Try
            ' Both columns hold SeikyuSime. The alias SeikyuSime2 gives the value member a column
            ' name distinct from the display member.
            strCreate = "Select SeikyuSime, SeikyuSime As SeikyuSime2 "
            strCreate = strCreate & " FROM TblSime "
            ' Rows are limited to the id held in the global gintHanbaitenId.
            strCreate = strCreate & " WHERE HanbaitenID = " & gintHanbaitenId
            If Trim(strYYYYMM) <> "" Then
                ' strYYYYMM is inserted unquoted, as a number. For 202404 a row qualifies when
                ' SimeStartYM <= 202404 and SimeEndYM is null or >= 202404, so its period covers
                ' that month. A blank strYYYYMM skips the period test.
                strCreate = strCreate & " AND (SimeStartYM <= " & strYYYYMM & ") AND (SimeEndYM Is Null Or (SimeEndYM) >= " & strYYYYMM & ")"
            End If
            ' GROUP BY collapses rows that share a SeikyuSime value, so each value appears once in
            ' the combo.
            strCreate = strCreate & " GROUP BY SeikyuSime"

            strValMemb = "SeikyuSime2"
            strDispMemb = "SeikyuSime"

            db.GS_SetDataCombo(strCreate, strValMemb, strDispMemb, True, ComboBox, True)

        Catch ex As Exception
            ' Only an exception gives False. The return value does not show whether any rows were
            ' found.
            GF_Get_Simebi = False
        End Try

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Get_Kaisyu
    'Overview     : コンボボックスセット
    'Argument     : ListBox--コード抽出
    'Return       : True/False
    '----------------------------------------------------------------------
    Public Function GF_Get_Kaisyu(ByRef ListBox As ListBox, _
                                  ByVal in_FirstRecInNull As Boolean) As Boolean

        Dim db As New clsDB
        Dim strCreate As String = ""
        Dim strValMemb As String = ""
        Dim strDispMemb As String = ""
        GF_Get_Kaisyu = True

        Try
            strCreate = "Select CK_CD, CK_Name "
            strCreate = strCreate & " FROM MstCollectKind "
            strCreate = strCreate & " WHERE HanbaitenID = " & gintHanbaitenId
            strCreate = strCreate & " ORDER BY CK_CD"

            ' CK_Name is passed in the value-member position and CK_CD in the display-member
            ' position of GS_SetDataListBox, with rows ordered by CK_CD.
            strValMemb = "CK_Name"
            strDispMemb = "CK_CD"

            Call db.GS_SetDataListBox(strCreate, strValMemb, strDispMemb, in_FirstRecInNull, ListBox)

        Catch ex As Exception
            GF_Get_Kaisyu = False
        End Try

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Change_SQL_CASE_Or_IIF
    'Overview     : CASE分又はIIf文作成
    'Argument     : in_Name   --> 判定文後名前
    '               in_Item   --> 対象アイテム
    '               in_Judge  --> 判定文数字
    '               in_Type   --> 判定文数字の形(String/Else)
    '               in_Answer --> 回答数字
    '               in_Else   --> 判定外値
    '               in_tYPE   --> 判定外値の形(String/Else)
    '               strMark   --> 記号指定
    'Return       : Return文字列
    '----------------------------------------------------------------------
    Public Function GF_Change_SQL_CASE_Or_IIF(ByVal in_Name As String, ByVal in_Item As String, ByVal in_Judge() As String, ByVal in_Type() As String, _
                                              ByVal in_Answer() As String, ByVal in_AnswerType() As String, ByVal in_Else As String, ByVal in_ElseType As String, _
                                              Optional ByVal strMark As String = "=") As Object

        Dim strCASE As String = ""
        Dim intCnt As Integer = 0

        Dim strWORD_D As String = ""
        Dim strWORD_A As String = ""
        Dim strWORD_E As String = ""
        Dim strMarkWord As String = ""

        ' Access branch: builds nested IIF calls, one per judge value, each taking the next as its
        ' false part.
        If g_strDataSource = "DMC For Access" Then
            'Accessの場合、条件は計三つ(IIF(Item = 0, 1, IIF(Item = 1, 2, 3)))
            strCASE = "IIF("
            ' With Item K, numeric judges 0 and 1, string answers A and B, string Else C and Name
            ' X, this path yields IIF(K = 0,'A',IIF(K = 1,'B','C')) AS X.
            If UBound(in_Judge) > 0 Then
                For intCnt = 0 To UBound(in_Judge)
                    If in_Type(intCnt) = "String" Then
                        strWORD_D = "'"
                    Else
                        strWORD_D = ""
                    End If
                    If in_AnswerType(intCnt) = "String" Then
                        strWORD_A = "'"
                    Else
                        strWORD_A = ""
                    End If
                    If in_ElseType = "String" Then
                        strWORD_E = "'"
                    Else
                        strWORD_E = ""
                    End If
                    ' Every condition after the first opens a new IIF as the false part of the
                    ' previous one.
                    If intCnt > 0 Then
                        strCASE = strCASE & ",IIF("
                    End If
                    ' A judge value of NULL, in any letter case, switches the operator to IS,
                    ' because = NULL never matches in SQL. Otherwise strMark is used, which
                    ' defaults to =.
                    If StrConv(in_Judge(intCnt), VbStrConv.Uppercase) = "NULL" Then
                        strMarkWord = " IS "
                    Else
                        strMarkWord = " " & strMark & " "
                    End If
                    ' Judges and answers are inserted as given and wrapped in single quotes only
                    ' when their type entry is String. Quotes inside them are not doubled, so text
                    ' values need GF_SingleQuato first. in_Type, in_Answer and in_AnswerType are
                    ' indexed in step with in_Judge and need at least as many entries.
                    strCASE = strCASE & in_Item & strMarkWord & _
                                        strWORD_D & in_Judge(intCnt) & strWORD_D & _
                                        "," & strWORD_A & in_Answer(intCnt) & strWORD_A
                Next

                ' The Else value closes the innermost IIF. Its quoting comes from in_ElseType,
                ' which the loop reassigns to the same value on each pass.
                strCASE = strCASE & "," & strWORD_E & in_Else & strWORD_E
                ' The loop closes the UBound inner IIFs; the outermost one is closed below,
                ' together with the alias.
                For intCnt = 0 To UBound(in_Judge) - 1
                    strCASE = strCASE & ")"
                Next

            Else
                ' A single judge builds one IIF(Item op value,answer,else), e.g. IIF(K =
                ' 0,'A','C'). intCnt is still 0 here, so index intCnt reads the first entry.
                If in_Type(0) = "String" Then
                    strWORD_D = "'"
                Else
                    strWORD_D = ""
                End If
                If in_AnswerType(intCnt) = "String" Then
                    strWORD_A = "'"
                Else
                    strWORD_A = ""
                End If
                If in_ElseType = "String" Then
                    strWORD_E = "'"
                Else
                    strWORD_E = ""
                End If
                If StrConv(in_Judge(intCnt), VbStrConv.Uppercase) = "NULL" Then
                    strMarkWord = " IS "
                Else
                    strMarkWord = " " & strMark & " "
                End If
                strCASE = strCASE & in_Item & strMarkWord & _
                                  strWORD_D & in_Judge(0) & strWORD_D & "," & _
                                  strWORD_A & in_Answer(0) & strWORD_A & "," & _
                                  strWORD_E & in_Else & strWORD_E
            End If

            ' With a name the expression is aliased with AS; without one only the closing
            ' parenthesis is added.
            If in_Name <> "" Then
                strCASE = strCASE & ")" & " AS " & in_Name
            Else
                strCASE = strCASE & ")"
            End If
        Else
            'Accessでない場合、条件は無限、最後に記号はなし
            If in_Name <> "" Then
                ' SQL Server branch with a name: the same inputs give X = CASE  WHEN K = 0 THEN
                ' 'A'  WHEN K = 1 THEN 'B' ELSE 'C' END, using the name = expression alias form of
                ' a SELECT list. The number of judges is not limited here.
                strCASE = strCASE & in_Name & " = CASE "

                For intCnt = 0 To UBound(in_Judge)
                    If in_Type(intCnt) = "String" Then
                        strWORD_D = "'"
                    Else
                        strWORD_D = ""
                    End If
                    If in_AnswerType(intCnt) = "String" Then
                        strWORD_A = "'"
                    Else
                        strWORD_A = ""
                    End If
                    If in_ElseType = "String" Then
                        strWORD_E = "'"
                    Else
                        strWORD_E = ""
                    End If
                    If StrConv(in_Judge(intCnt), VbStrConv.Uppercase) = "NULL" Then
                        strMarkWord = " IS "
                    Else
                        strMarkWord = " " & strMark & " "
                    End If
                    strCASE = strCASE & " WHEN " & in_Item & strMarkWord & _
                                        strWORD_D & in_Judge(intCnt) & strWORD_D & _
                                        " THEN " & strWORD_A & in_Answer(intCnt) & strWORD_A & " "
                Next

            Else
                ' Without a name the same WHEN list follows a bare CASE, with no alias.
                strCASE = strCASE & "CASE "
                For intCnt = 0 To UBound(in_Judge)
                    If in_Type(intCnt) = "String" Then
                        strWORD_D = "'"
                    Else
                        strWORD_D = ""
                    End If
                    If in_AnswerType(intCnt) = "String" Then
                        strWORD_A = "'"
                    Else
                        strWORD_A = ""
                    End If
                    If in_ElseType = "String" Then
                        strWORD_E = "'"
                    Else
                        strWORD_E = ""
                    End If
                    If StrConv(in_Judge(intCnt), VbStrConv.Uppercase) = "NULL" Then
                        strMarkWord = " IS "
                    Else
                        strMarkWord = " " & strMark & " "
                    End If
                    strCASE = strCASE & " WHEN " & in_Item & strMarkWord & _
                                        strWORD_D & in_Judge(intCnt) & strWORD_D & _
                                        " THEN " & strWORD_A & in_Answer(intCnt) & strWORD_A & " "
                Next

            End If

            ' ELSE and END close either form. strWORD_E still holds the quoting that the last loop
            ' pass chose from in_ElseType.
            strCASE = strCASE & "ELSE " & strWORD_E & in_Else & strWORD_E
            strCASE = strCASE & " END "
        End If

        Return strCASE

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Change_SQL_SUBSTRING_Or_MID
    'Overview     : SUBSTRING文/Mid$文作成
    'Argument     : 
    'Return       : Return文字列
    '----------------------------------------------------------------------
    Public Function GF_Change_SQL_SUBSTRING_Or_MID() As String

        Dim strSUBSTRING As String = ""

        If g_strDataSource = "DMC For Access" Then
            ' Only the function name is returned, and callers append the argument list, e.g. &
            ' "(Col, 1, 3)".
            strSUBSTRING = "Mid$"
        Else
            strSUBSTRING = "SUBSTRING"
        End If

        Return strSUBSTRING

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Change_SQL_Word_Size
    'Overview     : UCase$文/LCase$文/UPPER文/LOWER文作成
    'Argument     : in_Name  --> 戻り値名前
    '               in_Word  --> 大文字・小文字をある項目名
    '               in_WordType  --> TrueならU(L単語)、FalseならL(L単語)
    'Return       : Return文字列
    '----------------------------------------------------------------------
    Public Function GF_Change_SQL_Word_Size(ByVal in_Name As String, ByVal in_Word As String, ByVal in_WordType As Boolean) As Object

        Dim strText As String = ""
        Dim strSize As String = ""

        ' GF_Change_SQL_Word_Size("U", "Name", True) gives UCase$(Name) AS U on Access and
        ' UPPER(Name) AS U on SQL Server; False gives LCase$ or LOWER.
        If g_strDataSource = "DMC For Access" Then
            If in_WordType = True Then
                strSize = "UCase$"
            Else
                strSize = "LCase$"
            End If

            strText = strSize & "(" & in_Word & ") AS " & in_Name
        Else
            If in_WordType = True Then
                strSize = "UPPER"
            Else
                strSize = "LOWER"
            End If

            strText = strSize & "(" & in_Word & ") AS " & in_Name
        End If

        Return strText

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_Change_SQL_DATE
    'Overview     : Now()文/Date()文/GETDATE()文/CONVERT(char, GETDATE(), 111)文作成
    'Argument     : in_DateType  --> TrueならNow時間(GETDATE())、Falseなら今日のみ(CONVERT(char, GETDATE(), 111))
    'Return       : Return文字列
    '----------------------------------------------------------------------
    Public Function GF_Change_SQL_DATE(ByVal in_DateType As Boolean) As Object

        Dim strDate As String = ""

        ' True asks for date and time, as Now() or GETDATE(); False asks for today's date only. On
        ' SQL Server, style 111 of CONVERT renders the date as yyyy/mm/dd text.
        If g_strDataSource = "DMC For Access" Then
            If in_DateType = True Then
                strDate = "Now()"
            Else
                strDate = "Date()"
            End If
        Else
            If in_DateType = True Then
                strDate = "GETDATE()"
            Else
                strDate = "CONVERT(char, GETDATE(), 111)"
            End If

        End If

        Return strDate

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GS_Change_SQL_LIKE_Word
    'Overview     : V3.0とMDB用のLIKE検索、Replace検索の文字を返す関数
    'Argument     : 
    'Return       : Return文字列(Point型[gstrLikePerOrAsterisk]、Under型[gstrLikeUnderbarOrQuestion])
    '----------------------------------------------------------------------
    Public Sub GS_Change_SQL_LIKE_Word()

        Dim db As New clsDB

        ' Either data source gets % for any run of characters and _ for one character. The two
        ' globals hold these values only after this sub has run.
        If g_strDataSource = "DMC For Access" Then
            gstrLikePerOrAsterisk = "%"
            gstrLikeUnderbarOrQuestion = "_"
        Else
            gstrLikePerOrAsterisk = "%"
            gstrLikeUnderbarOrQuestion = "_"
        End If

    End Sub

    '--------------------------------------------------------------------
    'Sub/Function : GF_Change_SQL_Field_Union
    'Overview     : Microsoft Accessで&の変わりにSQL Server用の+を返す関数
    'Argument     :
    'Return       : 符号
    '--------------------------------------------------------------------
    Public Function GF_Change_SQL_Field_Union() As String

        If g_strDataSource = "DMC For Access" Then
            ' Returns the string-concatenation operator with surrounding spaces, & on Access and +
            ' on SQL Server, so A & B on one side reads A + B on the other.
            GF_Change_SQL_Field_Union = " & "
        Else
            GF_Change_SQL_Field_Union = " + "
        End If

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_SingleQuato
    'Overview     : 単一引用符"'"（シングルクォート）" ''"（シングルクォート×2つ）に変換する。
    '               SQL文の中で(')を使用する場合は、必ず通す等してその後SQL文を実行する。
    'Argument     : in_text --> 変換したい文字
    'Return       : return  --> 変換後の文字
    '--------------------------------------------------------------------
    Public Function GF_SingleQuato(ByVal in_text As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal: It's becomes
        ' It''s.
        Return Replace(in_text, "'", "''")
    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_GetMaxCDSql
    'Overview     : 取得した任意のコードをint、またはCInt（Access）に変換し、最大値を取得する。
    'Argument     : inFieldItem --> idの項目
    'Return       : SQL       --> 変換後の文字
    '--------------------------------------------------------------------
    Public Function GF_GetMaxCDSql(ByVal strInItem As String) As String
        ' Only the SELECT list is returned, and the caller appends FROM and any WHERE. Codes are
        ' converted to numbers before MAX, so 10 ranks above 9, whereas a text MAX would rank "9"
        ' higher.
        If g_strDataSource = "DMC For Access" Then
            Return "SELECT MAX(Clng(" & strInItem & ")) AS MaxCD"
        Else
            Return "SELECT MAX(CONVERT(int, " & strInItem & ")) AS MaxCD"
        End If
    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_TypeChangeSQL
    'Overview     : int型、string型、date型に変換するSQL文を返す。
    'Argument     : inFieldItem --> idの項目
    '               inType      --> 変換するタイプ(enum)
    'Return       : SQL文       --> 変換後の文字
    '--------------------------------------------------------------------
    Public Function GF_TypeChangeSQL(ByVal inFieldItem As String, ByVal inType As TypeConvertEnum) As String
        '任意の項目をint型及び、string型に変換するSQL文を返す。

        Dim reText As String = ""

        ' For a field Qty, TypeInt gives CInt(Qty) on Access and CONVERT(int, Qty) on SQL Server.
        ' Every result ends with a space so more SQL can follow directly.
        If g_strDataSource = "DMC For Access" Then
            '変換タイプarg2
            Select Case inType
                'int型に変換
                Case TypeConvertEnum.TypeInt ':
                    reText = "CInt(" & inFieldItem & ") "
                    'string型に変換
                Case TypeConvertEnum.TypeStr ':
                    reText = "Cstr(" & inFieldItem & ") "
                Case TypeConvertEnum.TypeLng ':
                    reText = "CLng(" & inFieldItem & ") "
                Case TypeConvertEnum.TypeDate ':
                    ' For TypeDate, inFieldItem is taken as literal date text rather than a
                    ' column: Access wraps it in # marks and SQL Server in single quotes, e.g.
                    ' CONVERT(datetime,'2024/04/01').
                    reText = "CDate(#" & inFieldItem & "#) "
            End Select
        Else
            '変換タイプarg2
            Select Case inType
                'int型に変換
                Case TypeConvertEnum.TypeInt ':
                    reText = "CONVERT(int, " & inFieldItem & ") "
                    'string型に変換
                Case TypeConvertEnum.TypeStr ':
                    reText = "CONVERT(VARCHAR, " & inFieldItem & ") "
                Case TypeConvertEnum.TypeLng ':
                    reText = "CONVERT(int, " & inFieldItem & ") "
                Case TypeConvertEnum.TypeDate ':
                    reText = "CONVERT(datetime,'" & inFieldItem & "') "
            End Select

        End If

        Return reText

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_ChangeSQLTrim
    'Overview     : SQLServerはLtrimRtrim、Acceessの場合はtrimの関数を返す。
    'Argument     : inFieldItem --> idの項目
    'Return       : SQL文       --> 変換後の文字
    '--------------------------------------------------------------------
    Public Function GF_ChangeSQLTrim(ByVal inFieldItem As String) As String
        Dim strText As String = ""

        If g_strDataSource = "DMC For Access" Then
            ' Access Trim strips both ends; SQL Server needs LTRIM around RTRIM for the same
            ' effect.
            strText = "Trim(" & inFieldItem & ")"
        Else
            strText = "Ltrim(Rtrim(" & inFieldItem & "))"
        End If

        Return strText

    End Function

    '--------------------------------------------------------------------
    'Sub/Function : GF_ChangeUniCodeName
    'Overview     : Unicode文字列の変換（Ｎ付加）：DMCAccessの場合は文字頭のＮの処理を省く
    'Argument     : strName --> 変換したい文言
    'Return       : trName  --> 変換後の文字列
    '--------------------------------------------------------------------
    Public Function GF_ChangeUniCodeName(ByVal strName As String) As String
        Dim strText As String = ""

        If g_strDataSource = "DMC For Access" Then
            strText = "'" & strName & "'"
        Else
            ' The N prefix makes SQL Server treat the literal as Unicode, e.g. N'abc', while
            ' Access gets a plain quoted literal. Quotes inside strName are not doubled here.
            strText = "N'" & strName & "'"
        End If

        Return strText

    End Function

#Region " ファイル処理関連 "

    ''' <summary>
    ''' Writes one key through WritePrivateProfileString; a failed write is not reported to the
    ''' caller.
    ''' </summary>
    Public Sub GS_WriteTextFile(ByVal strAppName As String, _
                                ByVal strKeyName As String, _
                                ByVal strString As String, _
                                ByVal strFileName As String)

        'テキストファイル書き込み
        WritePrivateProfileString(strAppName, strKeyName, strString, strFileName)

    End Sub

    Public Function GFStr_ReadTextFile(ByVal strAppName As String, _
                                       ByVal strKeyName As String, _
                                       ByVal strFileName As String) As String

        'テキストファイル読み込み
        Dim s As New StringBuilder(255)

        'テキスト読込

        GetPrivateProfileString(strAppName, strKeyName, "default", s, s.Capacity, strFileName)
        ' The buffer holds up to 255 characters, so a longer value comes back cut short. A missing
        ' key or file yields the literal text "default".
        Return s.ToString
    End Function

    Public Function GF_GetAppPath() As String

        ' Directory of the running assembly, with a trailing backslash added when absent so
        ' callers can append a file name directly.
        GF_GetAppPath = System.IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly.Location)
        If Right(GF_GetAppPath, 1) <> "\" Then
            GF_GetAppPath = GF_GetAppPath + "\"
        End If

    End Function

    Public Function GF_GetSystemPath() As String

        ' The Windows system folder, given a trailing backslash the same way.
        GF_GetSystemPath = System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.System)

        If Right(GF_GetSystemPath, 1) <> "\" Then
            GF_GetSystemPath = GF_GetSystemPath + "\"
        End If

    End Function
    ''' <summary>
    ''' すべてのフォルダとサブフォルダからすべてのファイルを検索する
    ''' </summary>
    ''' <param name="folder">検索を開始するフォルダ</param>
    ''' <param name="searchPattern">ファイル名の検索パターン</param>
    ''' <param name="files">見つかったファイルの全パスを追加するArrayList</param>
    Public Sub GetAllFiles( _
        ByVal folder As String, _
        ByVal searchPattern As String, _
        ByRef files As System.Collections.ArrayList)

        Dim f As String
        'フォルダ内のファイル名をすべて取得し、ArrayListに追加
        Dim fs As String() = System.IO.Directory.GetFiles(folder, searchPattern)
        ' This folder's files are added first, then each subfolder is walked depth-first. files
        ' must already be an ArrayList, and a folder that cannot be read raises an exception to
        ' the caller.
        files.AddRange(fs)
        'サブフォルダについて、再帰的に探索する
        Dim ds As String() = System.IO.Directory.GetDirectories(folder)
        For Each f In ds
            GetAllFiles(f, searchPattern, files)
        Next f
    End Sub

    Public Sub GF_FullPath_To_Folder_File(ByVal strFullPath As String, _
                                          ByRef out_strFolderName As String, _
                                          ByRef out_strFileName As String)

        Dim intCnt As Integer = 0
        Dim intIdx As Integer = 0

        ' Both outputs stay untouched when the folder part does not exist or the path has no
        ' backslash.
        If FileSystem.Dir(System.IO.Path.GetDirectoryName(strFullPath), FileAttribute.Directory) = "" Then Exit Sub
        If InStr(strFullPath, "\") = 0 Then Exit Sub

        ' Finds the last backslash: in C:\Data\a.csv it is character 8, so the folder becomes
        ' C:\Data\, keeping its trailing backslash, and the file becomes a.csv.
        For intCnt = 1 To Len(strFullPath)
            If Mid(strFullPath, intCnt, 1) = "\" Then
                intIdx = intCnt
            End If
        Next

        out_strFolderName = Mid(strFullPath, 1, intIdx)
        out_strFileName = Mid(strFullPath, intIdx + 1)

    End Sub

#End Region

    ''' <summary>
    ''' Each member is used as an index into P_Extension, so the members and the array entries must
    ''' stay in the same order.
    ''' </summary>
    Public Enum FileExtension
        All = 0
        Txt = 1
        Csv = 2
        Xls = 3
    End Enum

    ''' <summary>
    ''' Each entry is a description|pattern pair in OpenFileDialog filter form.
    ''' </summary>
    Private P_Extension() As String = {"すべてのファイル|*.*", _
                                      "テキストファイル|*.Txt", _
                                      "CSVファイル|*.Csv", _
                                      "Xlsファイル|*.Xls"}

    Public Function GF_StrOpenDialog(ByVal strDefaultFileName As String, _
                                     ByVal enuExtension() As Mod_Common.FileExtension) As String

        '必要な変数の宣言
        Dim intCntAr As Integer
        Dim intExtUBound As Integer = 0

        Dim fdif As New OpenFileDialog()
        Dim str As String = ""

        fdif.AddExtension = True
        fdif.FileName = strDefaultFileName

        ' Filters are joined with | in the order given: {Csv, All} yields
        ' CSVファイル|*.Csv|すべてのファイル|*.*. The first filter is the one selected when the dialog opens.
        intExtUBound = UBound(enuExtension)
        For intCntAr = 0 To intExtUBound
            If str = "" Then
                str = P_Extension(enuExtension(intCntAr))
            Else
                str = str & "|" & P_Extension(enuExtension(intCntAr))
            End If
        Next

        fdif.Filter = str

        ' Cancel or any result other than OK returns an empty string, which callers can use to
        ' detect that nothing was chosen.
        If fdif.ShowDialog() <> DialogResult.OK Then Return ""

        Return fdif.FileName

    End Function

#Region "<<カレンダーチェック処理>>"

#Region "<<休業日チェック処理>>"

    '-----------------------------------------------------------------------
    'Sub/Function : GF_ChkHolidayInfo
    'Overview     : 指定された日付が休業日がチェック処理
    'Argument     : [引数] dteToday   : 検査する日付
    '             : [引数] intShopHolidayKBN : 休業日区分返送用
    '               [Return] intShopHolidayKBN : 休業日区分Int
    '-----------------------------------------------------------------------
    Public Function GF_ChkHolidayInfo(ByVal dteToday As DateTime, ByRef intShopHolidayKBN As Integer) As Boolean

        Dim intHolidayCnt As Integer
        Dim intLoopCnt As Integer
        Dim usrHoliday() As usrHolidayData = Nothing

        ' The month's holiday list is rebuilt from the database on every call, starting from an
        ' empty array and a count of 0.
        Call GS_GetHoliday(DateAndTime.Year(dteToday), DateAndTime.Month(dteToday), usrHoliday, intHolidayCnt)

        For intLoopCnt = 0 To intHolidayCnt - 1
            ' Matching uses exact Date equality and list dates are at midnight, so a dteToday that
            ' carries a time of day never matches.
            If dteToday = usrHoliday(intLoopCnt).dteHoliday Then
                ' intShopHolidayKBN is written only on a match. Days added as Sunday substitutes
                ' or as days between holidays carry flag 0.
                intShopHolidayKBN = usrHoliday(intLoopCnt).intHolidayFlg
                Return True
            End If
        Next

        Return False

    End Function

    '-----------------------------------------------------------------------
    'Sub/Function : GF_ChkHoliday
    'Overview     : 指定された日付が休業日がチェック処理
    'Argument     : [引数] dteToday : 検査する日付
    '             : [引数] strHolidayName : 名前返送用
    '              [Return] True or False
    '-----------------------------------------------------------------------
    Public Function GF_ChkHoliday(ByVal dteToday As DateTime, _
                                  Optional ByRef strHolidayName As String = "") As Boolean

        Dim intHolidayCnt As Integer
        Dim intLoopCnt As Integer
        Dim usrHoliday() As usrHolidayData = Nothing

        Call GS_GetHoliday(DateAndTime.Year(dteToday), DateAndTime.Month(dteToday), usrHoliday, intHolidayCnt)

        For intLoopCnt = 0 To intHolidayCnt - 1
            If dteToday = usrHoliday(intLoopCnt).dteHoliday Then
                ' Days added as substitutes or between holidays have no name set, so
                ' strHolidayName can come back as Nothing while True is returned.
                strHolidayName = usrHoliday(intLoopCnt).strHolidayName
                Return True
            End If
        Next

        Return False

    End Function

    '-----------------------------------------------------------------------
    'Sub/Function : GS_GetHolidayYear
    'Overview     : 1月から12月までの祝日取得
    'Argument     : [引数] intYear : 対象年
    '               [返送] 祝日値
    '-----------------------------------------------------------------------
    Public Sub GS_GetHolidayYear(ByVal intYear As Integer, _
                                 ByRef usrHoliday() As usrHolidayData, _
                                 ByRef intHolidayCnt As Integer)

        Dim intDay As Integer = 0
        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader
        Dim intCnt As Integer
        Dim intMonth As Integer
        Dim intWeek As Integer
        Dim intDayOfTheWeek As Integer
        Dim intOldHolidayCnt As Integer
        Dim intLoopCnt As Integer
        Dim intIdx As Integer
        Dim strHolidayName As String = ""

        ' New entries are appended after the caller's existing intHolidayCnt entries, and the two
        ' passes at the end start scanning from this saved index.
        intOldHolidayCnt = intHolidayCnt

        Dim strCreate As String = "SELECT HolidayName, ShopHolidayKBN, Month, Week, DayOfTheWeek, Day, ShopHolidayKBN"
        strCreate = strCreate & " FROM MstHoliday"
        strCreate = strCreate & " WHERE DEL_FLG = 0 "

        ' On the 1.6 version series only Shop_ID 1 rows are read, unless both g_MltiBasedFlg and
        ' g_MltiBasedMasterFlg are set, in which case every shop's rows are read. Other series add
        ' no shop filter.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                Else
                    strCreate = strCreate & " AND Shop_ID = 1"
                End If
            Else
                strCreate = strCreate & " AND Shop_ID = 1"
            End If
        End If

        strCreate = strCreate & " AND HanbaitenID = " & gintHanbaitenId

        odrMst = Nothing

        Try

            ' An Exit Sub from inside the Try still runs Finally, so the equinoxes and derived
            ' days are added even when the database cannot be read.
            If Not db.GF_DBOpen() Then

                '失敗であればFalse
                Exit Sub

            End If

            If Not db.GF_DBReader(strCreate, odrMst) Then

                '失敗であればFalse
                Exit Sub

            End If

            'データ取得
            Do Until Not odrMst.Read()
                ' The array grows by one slot per row before the row is known to be usable. A
                ' weekday rule that yields no date leaves that slot unused and uncounted.
                ReDim Preserve usrHoliday(intHolidayCnt)

                intDay = 0

                ' Day > 0 marks a fixed-date row. Otherwise Week and DayOfTheWeek give the nth
                ' weekday of the month, e.g. Week 2 with DayOfTheWeek 2 for the second Monday.
                intDay = GS_NullToIIf(odrMst.Item("Day"), 0)
                strHolidayName = GS_NullToIIf(odrMst.Item("HolidayName"), "")
                intWeek = GS_NullToIIf(odrMst.Item("Week"), 0)
                intDayOfTheWeek = GS_NullToIIf(odrMst.Item("DayOfTheWeek"), 0)
                intMonth = GS_NullToIIf(odrMst.Item("Month"), 0)

                usrHoliday(intHolidayCnt).intHolidayFlg = GS_NullToIIf(odrMst.Item("ShopHolidayKBN"), 0)

                ' Fixed dates are built as y/m/d text and converted on assignment, so a row with
                ' Month 2 and Day 30 raises and ends the read loop through Catch.
                If intDay > 0 Then

                    '日付の場合
                    usrHoliday(intHolidayCnt).dteHoliday = CStr(intYear) & "/" & CStr(intMonth) & "/" & CStr(intDay)
                    usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
                    intHolidayCnt = intHolidayCnt + 1
                Else

                    '曜日の場合

                    If PF_GetHappyHoliday(intYear, intMonth, intWeek, intDayOfTheWeek) <> Nothing Then
                        ' PF_GetHappyHoliday returns Nothing when the computed day does not exist,
                        ' and such rows are skipped. The call is repeated to store the value.
                        usrHoliday(intHolidayCnt).dteHoliday = PF_GetHappyHoliday(intYear, intMonth, intWeek, intDayOfTheWeek)

                        usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
                        intHolidayCnt = intHolidayCnt + 1
                    End If
                End If
            Loop

        Catch ex As Exception
            '失敗した場合は構造体に戻る

        Finally
            ' Finally adds the two equinox days for the year whatever rows were read, and each
            ' ReDim makes room for the next entry before it is filled.
            ReDim Preserve usrHoliday(intHolidayCnt)
            '春分の日の設定
            intDay = Microsoft.VisualBasic.Int(20.69115 + 0.2421904 * (intYear - 2000)) - (intYear - 2000) \ 4

            ' For 2024: Int(20.69115 + 0.2421904 × 24) = Int(26.5037) = 26, minus 24 \ 4 = 6,
            ' gives March 20.
            usrHoliday(intHolidayCnt).dteHoliday = CStr(intYear) & "/" & "03/" & CStr(intDay)
            strHolidayName = "春分の日"
            usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
            intHolidayCnt = intHolidayCnt + 1

            '再度日付が冠しないようにReDim
            ReDim Preserve usrHoliday(intHolidayCnt)
            ''秋分の日の設定
            intDay = Microsoft.VisualBasic.Int(23.09 + 0.2421904 * (intYear - 2000)) - (intYear - 2000) \ 4
            ' For 2024: Int(23.09 + 5.8126) = Int(28.9026) = 28, minus 6, gives September 22.
            usrHoliday(intHolidayCnt).dteHoliday = CStr(intYear) & "/" & "09/" & CStr(intDay)
            strHolidayName = "秋分の日"
            usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
            intHolidayCnt = intHolidayCnt + 1

            ' Sorting first puts consecutive holidays next to each other, and both passes below
            ' depend on that order.
            Call PS_SortHoliday(usrHoliday, intHolidayCnt)

            '----------------------------------------------
            '国民の祝日間に挟まれた平日
            '----------------------------------------------
            For intCnt = intOldHolidayCnt To intHolidayCnt - 2

                ' A day is added between two holidays exactly two days apart when both have
                ' ShopHolidayKBN 0, so holidays on the 21st and 23rd add the 22nd; re-sorting
                ' restores the order. The For end value is fixed when the loop starts, so entries
                ' added here do not extend the scan.
                If DateAdd(DateInterval.Day, 2, usrHoliday(intCnt).dteHoliday) = usrHoliday(intCnt + 1).dteHoliday And
                   usrHoliday(intCnt).intHolidayFlg = 0 And
                   usrHoliday(intCnt + 1).intHolidayFlg = 0 Then

                    ReDim Preserve usrHoliday(intHolidayCnt)
                    usrHoliday(intHolidayCnt).dteHoliday = DateAdd(DateInterval.Day, 1, usrHoliday(intCnt).dteHoliday)
                    intHolidayCnt = intHolidayCnt + 1
                    Call PS_SortHoliday(usrHoliday, intHolidayCnt)
                End If
            Next

            For intCnt = intOldHolidayCnt To intHolidayCnt - 1

                ' Each Sunday holiday gets the first following day not already in the list. For a
                ' Sunday the 3rd with the 4th and 5th already listed, intLoopCnt climbs to 3 and
                ' the 6th is added.
                If Weekday(usrHoliday(intCnt).dteHoliday, vbSunday) = vbSunday Then
                    intLoopCnt = 1
                    Do

                        ' The search runs from the Sunday's own index onward and depends on the
                        ' sorted order. When nothing matches, the For leaves intIdx one past the
                        ' last index, which the test below detects.
                        For intIdx = intCnt To intHolidayCnt - 1
                            If DateAdd(DateInterval.Day, intLoopCnt, usrHoliday(intCnt).dteHoliday) = usrHoliday(intIdx).dteHoliday Then
                                Exit For
                            End If
                        Next

                        If intIdx > intHolidayCnt - 1 Then
                            ReDim Preserve usrHoliday(intHolidayCnt)
                            usrHoliday(intHolidayCnt).dteHoliday = DateAdd(DateInterval.Day, intLoopCnt, usrHoliday(intCnt).dteHoliday)
                            intHolidayCnt = intHolidayCnt + 1
                            Call PS_SortHoliday(usrHoliday, intHolidayCnt)
                            Exit Do
                        End If

                        intLoopCnt = intLoopCnt + 1
                    Loop
                End If
            Next

            ' Reader and connection are closed only at the end of Finally, after all derived days
            ' are added.
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try

    End Sub

    '-----------------------------------------------------------------------
    'Sub/Function : GS_GetHoliday
    'Overview     : 該当月の祝日を返す
    'Argument     : [引数] intYear : 対象年
    '             : [引数] intMonth : 対象月
    '               [返送] 祝日値
    '-----------------------------------------------------------------------
    Public Sub GS_GetHoliday(ByVal intYear As Integer, _
                             ByVal intMonth As Integer, _
                             ByRef usrHoliday() As usrHolidayData, _
                             ByRef intHolidayCnt As Integer)

        Dim intDay As Integer
        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader
        Dim intCnt As Integer
        Dim intWeek As Integer
        Dim intLoopCnt As Integer
        Dim intDayOfTheWeek As Integer
        Dim strHolidayName As String = ""
        Dim intIdx As Integer

        Dim strCreate As String = "SELECT HolidayName, ShopHolidayKBN, Month, Week, DayOfTheWeek, Day, ShopHolidayKBN"
        strCreate = strCreate & " FROM MstHoliday"
        ' Only rows for the requested month are read. The caller passes an empty array and a count
        ' of 0, because both passes below scan from index 0.
        strCreate = strCreate & " WHERE Month = " & intMonth
        strCreate = strCreate & " AND DEL_FLG = 0 "

        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                Else
                    strCreate = strCreate & " AND Shop_ID = 1"
                End If
            Else
                strCreate = strCreate & " AND Shop_ID = 1"
            End If
        End If

        strCreate = strCreate & " AND HanbaitenID = " & gintHanbaitenId

        odrMst = Nothing

        Try

            If Not db.GF_DBOpen() Then

                '失敗であればFalse
                Exit Sub

            End If

            If Not db.GF_DBReader(strCreate, odrMst) Then

                '失敗であればFalse
                Exit Sub

            End If

            'データ取得
            Do Until Not odrMst.Read()
                ReDim Preserve usrHoliday(intHolidayCnt)

                intDay = 0

                intDay = GS_NullToIIf(odrMst.Item("Day"), 0)
                strHolidayName = GS_NullToIIf(odrMst.Item("HolidayName"), "")
                intWeek = GS_NullToIIf(odrMst.Item("Week"), 0)
                intDayOfTheWeek = GS_NullToIIf(odrMst.Item("DayOfTheWeek"), 0)

                usrHoliday(intHolidayCnt).intHolidayFlg = GS_NullToIIf(odrMst.Item("ShopHolidayKBN"), 0)

                If intDay > 0 Then

                    '日付の場合
                    usrHoliday(intHolidayCnt).dteHoliday = CStr(intYear) & "/" & CStr(intMonth) & "/" & CStr(intDay)
                    usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
                    intHolidayCnt = intHolidayCnt + 1
                Else

                    ' Weekday-rule rows go through PF_GetHappyHoliday as in GS_GetHolidayYear, so
                    ' a nonexistent day, such as a fifth Monday in a month with four, is skipped.
                    If PF_GetHappyHoliday(intYear, intMonth, intWeek, intDayOfTheWeek) <> Nothing Then
                        usrHoliday(intHolidayCnt).dteHoliday = PF_GetHappyHoliday(intYear, intMonth, intWeek, intDayOfTheWeek)

                        usrHoliday(intHolidayCnt).strHolidayName = strHolidayName
                        intHolidayCnt = intHolidayCnt + 1
                    End If
                End If
            Loop

        Catch ex As Exception
            '失敗した場合は構造体に戻る

        Finally

            ' Only March and September get an equinox day, computed with the same formulas as in
            ' GS_GetHolidayYear; for 2024 these are the 20th and the 22nd.
            If intMonth = 3 Or intMonth = 9 Then
                Select Case intMonth
                    Case 3
                        intDay = Microsoft.VisualBasic.Int(20.69115 + 0.2421904 * (intYear - 2000)) - (intYear - 2000) \ 4
                        strHolidayName = "春分の日"
                    Case 9
                        intDay = Microsoft.VisualBasic.Int(23.09 + 0.2421904 * (intYear - 2000)) - (intYear - 2000) \ 4
                        strHolidayName = "秋分の日"
                End Select

                ReDim Preserve usrHoliday(intHolidayCnt)

                usrHoliday(intHolidayCnt).dteHoliday = CStr(intYear) & "/" & CStr(intMonth) & "/" & CStr(intDay)
                usrHoliday(intHolidayCnt).strHolidayName = strHolidayName

                intHolidayCnt = intHolidayCnt + 1

            End If

            ' The list must be sorted by date before the neighbour pass and the Sunday pass below.
            Call PS_SortHoliday(usrHoliday, intHolidayCnt)

            '----------------------------------------------
            '国民の祝日間に挟まれた平日
            '----------------------------------------------
            For intCnt = 0 To intHolidayCnt - 2

                ' Same in-between rule as in GS_GetHolidayYear, applied to this month's list only,
                ' so a holiday just across the month boundary is not considered.
                If DateAdd(DateInterval.Day, 2, usrHoliday(intCnt).dteHoliday) = usrHoliday(intCnt + 1).dteHoliday And
                   usrHoliday(intCnt).intHolidayFlg = 0 And
                   usrHoliday(intCnt + 1).intHolidayFlg = 0 Then
                    ReDim Preserve usrHoliday(intHolidayCnt)
                    usrHoliday(intHolidayCnt).dteHoliday = DateAdd(DateInterval.Day, 1, usrHoliday(intCnt).dteHoliday)
                    intHolidayCnt = intHolidayCnt + 1

                    Call PS_SortHoliday(usrHoliday, intHolidayCnt)
                End If
            Next

            ' Same Sunday substitution as in GS_GetHolidayYear, scanning from index 0.
            For intCnt = 0 To intHolidayCnt - 1

                If Weekday(usrHoliday(intCnt).dteHoliday, vbSunday) = vbSunday Then
                    intLoopCnt = 1
                    Do

                        For intIdx = intCnt To intHolidayCnt - 1
                            If DateAdd(DateInterval.Day, intLoopCnt, usrHoliday(intCnt).dteHoliday) = usrHoliday(intIdx).dteHoliday Then
                                Exit For
                            End If
                        Next

                        If intIdx > intHolidayCnt - 1 Then
                            ' In this month version too the first following free day is added as a
                            ' substitute with no name and flag 0; a Sunday at month end can add a
                            ' day in the next month.
                            ReDim Preserve usrHoliday(intHolidayCnt)
                            usrHoliday(intHolidayCnt).dteHoliday = DateAdd(DateInterval.Day, intLoopCnt, usrHoliday(intCnt).dteHoliday)
                            intHolidayCnt = intHolidayCnt + 1

                            Call PS_SortHoliday(usrHoliday, intHolidayCnt)
                            Exit Do
                        End If

                        intLoopCnt = intLoopCnt + 1
                    Loop
                End If
            Next

            ' Closing happens here even after an early Exit Sub, because Finally always runs.
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try

    End Sub

    '-----------------------------------------------------------------------
    'Sub/Function : PF_GetHappyHoliday
    'Overview     : 指定された日付を返す
    'Argument     : [引数] strNumber : どの日付か
    '-----------------------------------------------------------------------
    Private Function PF_GetHappyHoliday(ByVal intYear As Integer, _
                                        ByVal intMonth As Integer, _
                                        ByVal intNoWeek As Integer, _
                                        ByVal intDayOfTheWeek As Integer) As Date

        Dim intWeek As Integer
        Dim intDay As Integer

        ' intWeek is the weekday of the 1st, from 1 = Sunday to 7 = Saturday. An invalid month
        ' raises here, outside the Try.
        intWeek = Weekday(CDate(CStr(intYear) & "/" & CStr(intMonth) & "/" & "1"), vbSunday)

        '開始曜日が指定曜日以降だった場合の補正
        If intDayOfTheWeek >= intWeek Then intNoWeek = intNoWeek - 1

        ' day = 1 - weekday of the 1st + 7 × n + target weekday, after n was lowered by one when
        ' the target falls on or after the 1st's weekday. Second Monday, month starting Monday: n
        ' = 1, so 1 - 2 + 7 + 2 = 8. Third Monday, month starting Sunday: n = 2, so 1 - 1 + 14 + 2
        ' = 16.
        intDay = 1 - intWeek
        intDay = intDay + ((intNoWeek * 7) + intDayOfTheWeek)

        Try
            ' The y/m/d text converts to the Date return value inside the Try, so a day past the
            ' month's end, or a day of 0 or less, is caught and gives Nothing.
            PF_GetHappyHoliday = CStr(intYear) & "/" & CStr(intMonth) & "/" & CStr(intDay)
        Catch ex As Exception
            Err.Clear()
            PF_GetHappyHoliday = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'Sub/Function : PS_SortHoliday
    'Overview     : 指定された日付を並び変える
    'Argument     : [引数] usrHoliday : ソート用構造体
    '               [引数] intDataCnt : データ数
    '-----------------------------------------------------------------------
    Private Sub PS_SortHoliday(ByRef usrHoliday() As usrHolidayData, _
                               ByVal intDataCnt As Integer)

        Dim usrTemp As usrHolidayData
        Dim intIdxJ As Integer
        Dim intIdxI As Integer

        ' Exchange sort into ascending date order over the first intDataCnt entries only. A spare
        ' slot beyond intDataCnt, left by a skipped row, is not touched.
        For intIdxI = 0 To intDataCnt - 1

            For intIdxJ = intIdxI To intDataCnt - 1

                ' Swapping whenever the later entry is earlier leaves the smallest remaining date
                ' at intIdxI after each outer pass. Equal dates are not swapped.
                If usrHoliday(intIdxI).dteHoliday > usrHoliday(intIdxJ).dteHoliday Then
                    usrTemp = usrHoliday(intIdxI)
                    usrHoliday(intIdxI) = usrHoliday(intIdxJ)
                    usrHoliday(intIdxJ) = usrTemp
                End If
            Next

        Next

    End Sub

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_AutoHyphen
    'Overview     : ハイフン自動挿入
    'Argument     : in_TelNo - 処理文字列
    '               intShopID - 店舗ID
    'Return       : ハイフン自動挿入後文字列
    '------------------------------------------------------------------------------------------------------
    Public Function GF_SetHyphen(ByVal in_TelNo As String, _
                                 ByVal intShopID As Integer) As String
        Dim strTelNoNon As String = ""
        Dim strTelNoHyphen As String = ""
        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader
        Dim intLen As Integer = 0
        Dim strSQL As String = ""
        Dim strLast4 As String = ""
        Dim intCityAndArea As Integer = 0
        Dim strCityAndArea As String = ""
        Dim strTel4th5th6th As String = ""
        Dim strTel7th8th9th As String = ""
        Dim intInCityNoLen As Integer = 0
        Dim intInNoStartLoc As Integer = 0
        Dim strSingleTel As String = ""
        Dim intInnerNoLen As Integer = 0


        GF_SetHyphen = ""
        odrMst = Nothing

        ' Nothing or empty input leaves the result as the empty string set above.
        If in_TelNo Is Nothing Or in_TelNo = "" Then
        Else

            ' Existing hyphens are removed first, so input that is already formatted is split
            ' again from its digits.
            strTelNoNon = Replace(in_TelNo, "-", "")

            Try
                intLen = Len(strTelNoNon)

                ' Cases are chosen by digit count. Lengths 9 and 12 or more come back as bare
                ' digits through Case Else.
                Select Case intLen

                    ' Five to eight digits are split before the last four: 1234567 becomes
                    ' 123-4567.
                    Case 5 To 8
                        strLast4 = Right(strTelNoNon, 4)

                        intCityAndArea = intLen - 4

                        strCityAndArea = GFStr_Left(strTelNoNon, intCityAndArea)

                        strTelNoHyphen = strCityAndArea & "-" & strLast4
                        GF_SetHyphen = strTelNoHyphen
                        '番号なし/fax折り返し電話です（ハイフン自動挿入しない）
                    Case Is < 5
                        ' Under five digits, the digits are returned as they are.
                        GF_SetHyphen = strTelNoNon

                        '電話、FAXのみ
                    Case 10
                        ' Ten digits: the first six are looked up in MstTEL, whose row supplies
                        ' the first and second groups, and the last four form the third group.
                        strSingleTel = GFStr_Left(strTelNoNon, 6)
                        strLast4 = Right(strTelNoNon, 4)

                        strSQL = "SELECT TelephoneCityOutNo, TelephoneCityInNo"
                        strSQL = strSQL & " FROM MstTEL"
                        strSQL = strSQL & " WHERE TelephoneCityOutInNo = '" & GF_SingleQuato(strSingleTel) & "'"

                        If Not db.GF_DBOpen() Then
                            GoTo lbl_SetHyphenEnd
                        End If

                        ' Paths that jump to the label also pass through Finally, which closes the
                        ' reader and connection again after these explicit closes.
                        If Not db.GF_DBReader(strSQL, odrMst) Then
                            db.GS_DRClose(odrMst)
                            db.GS_DBClose()
                            GoTo lbl_SetHyphenEnd
                        End If

                        ' Only the first matching row is read, and a null column gives an empty
                        ' string.
                        Do Until Not odrMst.Read()
                            strCityAndArea = IIf(Not IsDBNull(odrMst("TelephoneCityOutNo")), odrMst("TelephoneCityOutNo"), "")
                            strTel4th5th6th = IIf(Not IsDBNull(odrMst("TelephoneCityInNo")), odrMst("TelephoneCityInNo"), "")
                            Exit Do
                        Loop

                        db.GS_DRClose(odrMst)
                        db.GS_DBClose()


                        ' A MstTEL hit with groups 03 and 1234 and last four 5678 gives
                        ' 03-1234-5678.
                        If strCityAndArea <> "" Then
                            strTelNoHyphen = strCityAndArea & "-" & strTel4th5th6th & "-" & strLast4
                            GF_SetHyphen = strTelNoHyphen

                        Else

                            ' Otherwise the longest known leading prefix is searched, from 5
                            ' digits down to 1. The first prefix with a CityInNo above 0 sets how
                            ' many digits form the middle group. Each attempt opens and closes its
                            ' own connection.
                            For intLen = 5 To 1 Step -1
                                strCityAndArea = GFStr_Left(strTelNoNon, intLen)

                                strSQL = "SELECT CityInNo"
                                strSQL = strSQL & " FROM MstTelephoneCityNo"
                                strSQL = strSQL & " WHERE CityOutNo = '" & GF_SingleQuato(strCityAndArea) & "'"

                                If Not db.GF_DBOpen() Then
                                    GoTo lbl_SetHyphenEnd
                                End If


                                If Not db.GF_DBReader(strSQL, odrMst) Then
                                    db.GS_DRClose(odrMst)
                                    db.GS_DBClose()
                                    GoTo lbl_SetHyphenEnd
                                End If
                                Do Until Not odrMst.Read()
                                    intInCityNoLen = IIf(Not IsDBNull(odrMst("CityInNo")), odrMst("CityInNo"), 0)
                                    Exit Do
                                Loop

                                db.GS_DRClose(odrMst)
                                db.GS_DBClose()

                                If intInCityNoLen > 0 Then
                                    intInNoStartLoc = intLen
                                    Exit For
                                End If
                            Next

                            If intInNoStartLoc > 0 Then
                                ' With prefix 045 found and CityInNo 3, 0451234567 gives the
                                ' middle group Mid(…, 4, 3) = 123 and the rest 4567, so the result
                                ' is 045-123-4567.
                                strTel4th5th6th = Mid(strTelNoNon, intInNoStartLoc + 1, intInCityNoLen)
                                strTel7th8th9th = Mid(strTelNoNon, intInNoStartLoc + intInCityNoLen + 1)

                                strTelNoHyphen = strCityAndArea & "-" & strTel4th5th6th & "-" & strTel7th8th9th
                                GF_SetHyphen = strTelNoHyphen
                            Else
                                ' No known prefix: the digits are returned without hyphens.
                                GF_SetHyphen = strTelNoNon
                            End If
                        End If

                    Case 11

                        ' Eleven digits skip MstTEL and go straight to the prefix search:
                        ' 09012345678 with prefix 090 and CityInNo 4 gives 090-1234-5678.
                        For intLen = 5 To 1 Step -1
                            strCityAndArea = GFStr_Left(strTelNoNon, intLen)

                            strSQL = "SELECT CityInNo"
                            strSQL = strSQL & " FROM MstTelephoneCityNo"
                            strSQL = strSQL & " WHERE CityOutNo = '" & GF_SingleQuato(strCityAndArea) & "'"

                            If Not db.GF_DBOpen() Then
                                GoTo lbl_SetHyphenEnd
                            End If

                            If Not db.GF_DBReader(strSQL, odrMst) Then
                                db.GS_DRClose(odrMst)
                                db.GS_DBClose()
                                GoTo lbl_SetHyphenEnd
                            End If

                            Do Until Not odrMst.Read()
                                intInCityNoLen = IIf(Not IsDBNull(odrMst("CityInNo")), odrMst("CityInNo"), 0)
                                Exit Do
                            Loop

                            db.GS_DRClose(odrMst)
                            db.GS_DBClose()

                            If intInCityNoLen > 0 Then
                                intInNoStartLoc = intLen
                                Exit For
                            End If
                        Next

                        If intInNoStartLoc > 0 Then
                            strTel4th5th6th = Mid(strTelNoNon, intInNoStartLoc + 1, intInCityNoLen)
                            strTel7th8th9th = Mid(strTelNoNon, intInNoStartLoc + intInCityNoLen + 1)

                            strTelNoHyphen = strCityAndArea & "-" & strTel4th5th6th & "-" & strTel7th8th9th
                            GF_SetHyphen = strTelNoHyphen

                        Else
                            '該当データなしの場合
                            GF_SetHyphen = strTelNoNon
                        End If

                    Case Else
                        GF_SetHyphen = strTelNoNon

                End Select

            Catch ex As Exception
                ' Any exception returns the input exactly as given, hyphens included, after
                ' showing the error number and text.
                GF_SetHyphen = in_TelNo
                Call GS_OkOnlyCriticalMSG(CStr(Err.Number) & ":" & Err.Description)
                Err.Clear()
            Finally
                db.GS_DRClose(odrMst)
                db.GS_DBClose()
            End Try
' Early exits after a failed open or read land here with the result still the empty string.
lbl_SetHyphenEnd:
        End If

    End Function
#End Region
#End Region

#Region "PrintItemSetUpマスタの項目取得関数"

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_GetPrintItemStatus
    'Overview     : PrintItemSetUpマスタの指定ItemのPrintStatusを返す 
    '             : Trueの場合印刷あり
    '               引数１－useMode
    '               引数２－印刷種類
    '               引数３－印刷項目内容
    '               引数4-店舗 
    'Argument     :
    'Return       : If(PrintItemStatus = 1) Then Return オン/オフ
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetPrintItemStatus(ByVal in_PrintKind As Integer, _
                                          ByVal in_ItemCD As Integer, _
                                          Optional ByVal in_ShopID As Integer = 1 _
                                          ) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""
        Dim odrMst As Odbc.OdbcDataReader
        Dim intStatus As Integer
        Dim blnReturn As Boolean

        GF_GetPrintItemStatus = False

        blnReturn = False
        odrMst = Nothing

        Try
            ' Looks up one print item by kind and item code for the id in gintHanbaitenId.
            strSQL = "SELECT"
            strSQL = strSQL & " PrintItemStatus"
            strSQL = strSQL & " FROM MstPrintItemSetUp "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND PrintKind = " & in_PrintKind
            strSQL = strSQL & " AND PrintItemCD = " & in_ItemCD

            If Not db.GF_DBOpen() Then
                GoTo lbl_GF_GetPrintItemStatus
            End If

            ' A failed open or read jumps past the assignment and returns the initial False, and
            ' Finally still closes.
            If Not db.GF_DBReader(strSQL, odrMst) Then
                GoTo lbl_GF_GetPrintItemStatus
            End If

            ' Only the first row is read. A null status or a missing row leaves intStatus at 0.
            Do Until Not odrMst.Read()
                intStatus = IIf(Not IsDBNull(odrMst("PrintItemStatus")), odrMst("PrintItemStatus"), 0)
                Exit Do
            Loop

            ' Only status 1 gives True; 2, 0 and any other value give False.
            Select Case intStatus
                Case 1
                    blnReturn = True
                Case 2
                    blnReturn = False
            End Select

            GF_GetPrintItemStatus = blnReturn

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)

            Err.Clear()

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try
lbl_GF_GetPrintItemStatus:

    End Function

#End Region

#Region "ShopStandbyマスタの項目取得関数"


    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_GetShopStandbyStatus
    'Overview     : 設定マスタの指定ItemのStandbyStatusを返す 
    '             : Trueの場合待機あり
    '               引数１－useMode
    '               引数２－印刷種類
    '               引数３－印刷項目内容
    '               引数4-店舗
    'Argument     :
    'Return       : If(intStatus = 1) Then Return オン/オフ
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetShopStandby(ByVal in_Kind As Integer, _
                                      ByVal in_ItemCD As Integer, _
                                      Optional ByVal in_ShopID As Integer = 1) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""
        Dim odrMst As Odbc.OdbcDataReader
        Dim intStatus As Integer
        Dim blnReturn As Boolean

        GF_GetShopStandby = False

        blnReturn = False
        odrMst = Nothing

        Try
            ' Same pattern as GF_GetPrintItemStatus against MstShopStandby: True only when the
            ' first row's StandbyStatus is 1, and False for any other status, for no row, or for a
            ' failed open or read.
            strSQL = "SELECT"
            strSQL = strSQL & " StandbyStatus"
            strSQL = strSQL & " FROM MstShopStandby "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND StandbyKind = " & in_Kind
            strSQL = strSQL & " AND StandbyItemCD = " & in_ItemCD

            If Not db.GF_DBOpen() Then
                GoTo lbl_GF_GetShopStandby
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                GoTo lbl_GF_GetShopStandby
            End If

            Do Until Not odrMst.Read()
                intStatus = IIf(Not IsDBNull(odrMst("StandbyStatus")), odrMst("StandbyStatus"), 0)
                Exit Do
            Loop

            Select Case intStatus
                Case 1
                    blnReturn = True
                Case 2
                    blnReturn = False
            End Select

            GF_GetShopStandby = blnReturn

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)

            Err.Clear()

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try
lbl_GF_GetShopStandby:

    End Function
    'エラーチェックを行う為に追加
    Public Function GF_GetShopStandby_DataCheck(ByVal in_Kind As Integer, _
                                      ByVal in_ItemCD As Integer, _
                                      ByVal in_ShopID As Integer, _
                                      ByRef blnValue As Boolean) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""
        Dim odrMst As Odbc.OdbcDataReader
        Dim intStatus As Integer


        odrMst = Nothing

        strSQL = "SELECT"
        strSQL = strSQL & " StandbyStatus"
        strSQL = strSQL & " FROM MstShopStandby "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND StandbyKind = " & in_Kind
        strSQL = strSQL & " AND StandbyItemCD = " & in_ItemCD

        ' On the 1.6 version series the shop filter uses in_ShopID only when g_MltiBasedFlg and
        ' g_MltiBasedMasterFlg are both set, and is fixed at 1 otherwise. Other series add no shop
        ' filter.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                    strSQL = strSQL & " AND ShopID = " & in_ShopID
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            Else
                strSQL = strSQL & " AND ShopID = 1"
            End If
        End If

        Try
            If Not db.GF_DBOpen() Then
                Return False
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                Return False
            End If

            ' Unlike GF_GetShopStandby, this tells a missing row apart from a stored value: True
            ' means a row was found, and blnValue carries its status.
            If odrMst.HasRows Then
                'データがある場合
                Do Until Not odrMst.Read()
                    intStatus = IIf(Not IsDBNull(odrMst("StandbyStatus")), odrMst("StandbyStatus"), 0)
                    Exit Do
                Loop

                ' blnValue is written only for status 1 or 2. Any other status leaves the caller's
                ' value in place while True is still returned.
                Select Case intStatus
                    Case 1
                        blnValue = True
                    Case 2
                        blnValue = False
                End Select

                Return True

            Else
                'データが存在しない場合
            End If

        Catch ex As Exception
            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)
            Err.Clear()

        Finally

            ' Every path that does not return True, including no row and an exception, falls
            ' through to the Boolean default False.
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try

    End Function

#End Region

#Region "<< コンボボックス同期処理 >>"

    '----------------------------------------------------------------------
    'Sub/Function : GS_ComboSelectIndexChange
    'Overview     : コンボボックスのSelectedIndexChangedイベントで使用
    '               連動するテキストコントロールに選択された値を返す
    'Argument     : in_ObbeMex --> SVCombo
    '               in_Text --> テキストボックス
    '               in_CDName --> コードカラム名
    'Return       : True(OK)/False(NG)
    '----------------------------------------------------------------------
    Public Sub GS_ComboSelectIndexChange(ByVal txtCD As System.Windows.Forms.TextBox, _
                                         ByVal cboName As ObbeMex.SVCombo, _
                                         ByVal strCDName As String)

        Try

            ' A DBNull SelectedValue, such as a blank first row, is mapped to -1 and clears the
            ' code box.
            If GS_NullToIIf(cboName.SelectedValue, -1) = -1 Then
                txtCD.Text = ""
            Else
                ' Otherwise the code box shows the strCDName column of the selected item. Any
                ' failure, such as a missing column, clears the box in Catch.
                txtCD.Text = cboName.SelectedItem(strCDName)
            End If

        Catch ex As Exception

            txtCD.Text = ""
            Err.Clear()

        End Try

    End Sub

    '----------------------------------------------------------------------
    'Sub/Function : GS_TextBoxLeave
    'Overview     : テキストボックスのLeaveイベントで使用
    '               文字列を数値に変換してコンボも同期する
    '               連動コンボに存在しない場合、コード項目は空白(null)
    '               名称項目は0行目(NULL)
    'Argument     : in_Text --> テキストボックス
    '               in_ObbeMex --> SVCombo
    '               in_CDName --> コードカラム名
    '               in_format --> コードフォーマット
    'Return       : True(OK)/False(NG)
    '----------------------------------------------------------------------
    Public Sub GS_TextBoxLeave(ByVal txtCD As System.Windows.Forms.TextBox, _
                               ByVal cboName As ObbeMex.SVCombo, _
                               ByVal strCDName As String, _
                               ByVal strFormat As String)

        Dim dt As DataTable = New DataTable
        Dim intCnt As Integer

        Try
            ' Blank code: the combo moves to row 0 unless nothing or row 0 is already selected.
            ' Other text is first reformatted with strFormat, so 7 with 000 becomes 007.
            ' Non-numeric text raises in CInt, and Catch swallows it, leaving both controls
            ' unchanged.
            If Trim(txtCD.Text) = "" Then
                If cboName.SelectedIndex = -1 Or cboName.SelectedIndex = 0 Then
                    Exit Sub
                Else
                    cboName.SelectedIndex = 0
                End If
            Else

                'コードをセット時フォーマットする
                txtCD.Text = Microsoft.VisualBasic.Format(CInt(txtCD.Text), strFormat)
                'コンボボックスのデータソースを取得
                dt = cboName.DataSource
                'データソースの0行目にコードNULLデータがあるか？
                If dt.Rows(0)(strCDName) Is DBNull.Value Then
                    ' When row 0 holds a null code, the search starts at row 1. A null code cell
                    ' compares as strFormat itself, so text equal to the format string, such as
                    ' 000, can match it.
                    For intCnt = 1 To cboName.Items.Count - 1
                        '取得と設定を同時に行い、データが設定されている場合
                        If GS_NullToIIf(dt.Rows(intCnt)(strCDName), strFormat) = txtCD.Text Then
                            '一致したコードのイテレータをアクティブにする
                            cboName.SelectedIndex = intCnt
                            Exit Sub
                        End If
                    Next

                Else
                    ' Rows are indexed up to the combo's item count, which assumes one combo item
                    ' per DataTable row. The first row whose code equals the text is selected.
                    For intCnt = 0 To cboName.Items.Count - 1
                        '取得と設定を同時に行い、データが設定されている場合
                        If GS_NullToIIf(dt.Rows(intCnt)(strCDName), strFormat) = txtCD.Text Then
                            '一致したコードのイテレータをアクティブにする
                            cboName.SelectedIndex = intCnt
                            Exit Sub
                        End If
                    Next
                End If


                'アクティブなデータがない場合
                If dt.Rows(0)(strCDName) Is DBNull.Value Then
                    '0行目にコードNULLデータがある場合0行目部分をアクティブ
                    cboName.SelectedIndex = 0
                    ' No match and a null row 0: row 0 is selected and the code box is cleared.
                    txtCD.Text = ""
                    Exit Sub
                Else
                    '無視行目にしかコードNULLデータが無い場合、どちらも0行目部分をアクティブにする
                    cboName.SelectedIndex = 0
                    ' No match and no null row: row 0 is selected and its code replaces the typed
                    ' text.
                    txtCD.Text = cboName.SelectedItem(strCDName)
                End If
            End If

        Catch ex As Exception
            ' Errors are swallowed, so a failed leave keeps the controls in whatever state they
            ' had reached.
            Err.Clear()
        End Try

    End Sub

#End Region

#Region " バックアップ実行時に使用の関数 "
    '----------------------------------------------------------------------
    'Sub/Function : GF_DataCheck
    'Overview     : データ存在チェック
    'Argument     : strTableName--抽出テーブル名
    'Return       : TRUE(有り)/FALSE(無し)
    '----------------------------------------------------------------------
    Public Function GF_DataCheck(ByVal strTableName As String _
                                   ) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""
        Dim odrMst As Odbc.OdbcDataReader

        GF_DataCheck = True
        odrMst = Nothing

        ' Selects every row of the named table only to test HasRows. The table name is inserted as
        ' given.
        strSQL = " SELECT * FROM " & strTableName

        Try
            ' Opens with the global data source name, ID and password. If that fails, the jump
            ' skips the False assignments and the initial True is returned.
            If Not db.GF_DBOpen(g_strDataSource, gstrIDName, gstrPass) Then
                GoTo lbl_GF_DataCheck
            End If

            ' A failed read, for example on a missing table, returns False.
            If Not db.GF_TranDBReaderChk(strSQL, odrMst) Then
                GF_DataCheck = False
                GoTo lbl_GF_DataCheck
            End If

            If odrMst.HasRows Then
                'データがある場合
                GF_DataCheck = True
            Else
                'データが存在しない場合
                GF_DataCheck = False
            End If

        Catch ex As Exception
            ' Any exception also gives False.
            GF_DataCheck = False
            'データがない場合、エラーに入ります
        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()
        End Try
lbl_GF_DataCheck:

    End Function


    '----------------------------------------------------------------------
    'Sub/Function : GF_TableCheck
    'Overview     : テーブル販売チェック
    'Argument     : strTableName--抽出テーブル名
    'Return       : TRUE(有り)/FALSE(無し)
    '----------------------------------------------------------------------
    Public Function GF_TableCheck(ByVal strTableName As String _
                                   ) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""


        GF_TableCheck = True

        Try

            strSQL = " SELECT * FROM " & strTableName

            ' An open failure jumps straight to the label and keeps the initial True.
            If Not db.GF_DBOpen(g_strDataSource, gstrIDName, gstrPass) Then
                GoTo lbl_GF_TableCheck
            End If

            ' True when the SELECT runs, meaning the table exists; the connection is closed before
            ' jumping out.
            If db.GF_DBCheckExecute(strSQL) = True Then
                GF_TableCheck = True
                db.GS_DBClose()
                GoTo lbl_GF_TableCheck
            End If

        Catch ex As Exception
            Err.Clear()
        End Try

        ' Reached when the SELECT fails or raises: the connection is closed and False is returned.
        db.GS_DBClose()
        GF_TableCheck = False

lbl_GF_TableCheck:

    End Function


    '----------------------------------------------------------------------
    'Sub/Function : GF_FieldCheck
    'Overview     : テーブル有り/項目有無チェック
    'Argument     : strTableName--抽出テーブル名
    '               strFieldName--抽出項目名
    'Return       : TRUE(有り)/FALSE(無し)
    '----------------------------------------------------------------------
    Public Function GF_FieldCheck(ByVal strTableName As String, _
                                  ByVal strFieldName As String _
                                   ) As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""


        GF_FieldCheck = False

        Try

            ' Selecting the single column succeeds only when both the table and the column exist.
            strSQL = " SELECT " & strFieldName & " FROM " & strTableName

            If Not db.GF_DBOpen(g_strDataSource, gstrIDName, gstrPass) Then
                GoTo lbl_GF_FieldCheck
            End If

            ' Success returns True. A failed open or a failed SELECT returns False.
            If db.GF_DBCheckExecute(strSQL) Then
                GF_FieldCheck = True
                db.GS_DBClose()
                GoTo lbl_GF_FieldCheck
            End If

        Catch ex As Exception
            Err.Clear()
        End Try

        db.GS_DBClose()
        GF_FieldCheck = False

lbl_GF_FieldCheck:

    End Function


    '----------------------------------------------------------------------
    'Sub/Function : GS_MakeWrkSimeRirekiTable
    'Overview     : ワークテーブル「WrkSimeRireki」を新規作成する
    'Argument     : 
    'Return       : なし
    '----------------------------------------------------------------------
    Public Sub GS_MakeWrkSimeRirekiTable()

        Dim db As New clsDB
        Dim strSQL As String = ""

        'SQLの作成
        strSQL = "SELECT * INTO WrkSimeRireki FROM TblSime;"

        ' SELECT INTO creates WrkSimeRireki as a copy of TblSime's columns and rows. It fails when
        ' WrkSimeRireki already exists, so an earlier copy must be removed first.
        Try
            If Not db.GF_DBOpen() Then

                ' Throwing routes both an open failure and an execute failure to the single
                ' message in Catch.
                Throw New Exception

            End If

            If Not db.GF_DBExecute(strSQL) Then

                Throw New Exception

            End If

        Catch ex As Exception
            Err.Clear()
            Call GS_OkOnlyInfoMSG("ワークテーブルの作成に失敗しました。")
        Finally
            db.GS_DBClose()
        End Try

    End Sub

    '--------------------------------------------------------------------
    'Sub/Function : GF_GetFromToYMD
    'Overview     : データバックアップ処理 FROM TO算出
    'Argument     : 
    'Return       : true/False
    '--------------------------------------------------------------------
    Public Function GF_GetFromToYMD(ByRef intFromDay As Integer, _
                                    ByRef intToDay As Integer, _
                                    Optional ByVal intShopID As Integer = 1) As Boolean

        Dim db As New clsDB
        Dim dr As Odbc.OdbcDataReader = Nothing
        Dim strSql As String = ""
        Dim intCnt As Integer = 0

        ' For each ManegementYM, takes the largest and smallest SeikyuSime of rows with DEL_FLG 0,
        ' newest month first.
        strSql = " SELECT "
        strSql = strSql & " Max(SeikyuSime) As MaxSime, "
        strSql = strSql & " Min(SeikyuSime) As MinSime, "
        strSql = strSql & " ManegementYM "
        strSql = strSql & " FROM MstCollectKind "
        strSql = strSql & " WHERE DEL_FLG = 0 "
        strSql = strSql & " GROUP BY ManegementYM "
        strSql = strSql & " ORDER BY ManegementYM DESC "

        ' The connection is opened outside the Try, so a failed open returns False without closing
        ' anything.
        If Not db.GF_DBOpen() Then

            GF_GetFromToYMD = False
            Exit Function

        End If

        Try

            If Not db.GF_DBReader(strSql, dr) Then

                db.GS_DBClose()
                GF_GetFromToYMD = False
                Exit Function

            Else

                ' No rows: both outputs stay unchanged and False is returned.
                If dr.HasRows = False Then

                    db.GS_DRClose(dr)
                    db.GS_DBClose()

                    GF_GetFromToYMD = False
                    Exit Function

                End If

            End If

            Do While dr.Read()

                If intCnt = 0 Then

                    ' Newest month only: a MaxSime above 30 starts the range on the 1st of the
                    ' previous month, so 202404 gives 20240301.
                    If dr.Item("MaxSime") > 30 Then

                        intFromDay = CStr(Format(DateAdd(DateInterval.Month, -1, GF_IntToDate(dr.Item("ManegementYM") & "01")), "yyyyMMdd"))

                    Else

                        ' Otherwise the range starts the day after MaxSime, one month back: 202404
                        ' with MaxSime 20 reads 20240421 and gives 20240321. MaxSime 30 reads
                        ' 20240431, which GF_IntToDate clamps to April 30, giving 20240330.
                        intFromDay = CStr(Format(DateAdd(DateInterval.Month, -1, GF_IntToDate(dr.Item("ManegementYM") & CStr(Format(CDbl(dr.Item("MaxSime")) + 1, "00")))), "yyyyMMdd"))

                    End If

                    ' The end is day MinSime of that month plus two months: 202404 with MinSime 10
                    ' gives 20240610.
                    intToDay = CStr(Format(DateAdd(DateInterval.Month, 2, GF_IntToDate(dr.Item("ManegementYM") & CStr(Format(dr.Item("MinSime"), "00")))), "yyyyMMdd"))

                Else

                    ' Each older month overwrites intToDay, so the final end comes from the oldest
                    ' ManegementYM, which is the last row in descending order.
                    intToDay = CStr(Format(DateAdd(DateInterval.Month, 2, GF_IntToDate(dr.Item("ManegementYM") & CStr(Format(dr.Item("MinSime"), "00")))), "yyyyMMdd"))

                End If

                intCnt += 1

            Loop

            ' Return True still runs Finally, which closes the reader and the connection.
            Return True

        Catch ex As Exception

            db.GS_DRClose(dr)
            db.GS_DBClose()

            Return False

        Finally

            db.GS_DRClose(dr)
            db.GS_DBClose()

        End Try
    End Function

    '----------------------------------------------------------------------
    'Sub/Function : IsDebug
    'Overview     : デバッグ動作かリリース動作かをチェック
    'Argument     : なし
    'Return       : True()/False()
    '----------------------------------------------------------------------
    Public Function IsDebug() As Boolean
        '変数に値を設定
        Dim x As Integer = 1
        '変数を０で除算
        Dim y As Integer = 0
        ' Debug.Print and its argument are compiled into a Debug build only, so the Integer
        ' division by 0 below raises the error there and nowhere else.
        On Error GoTo ErrHandler
        '戻り値にFalseを設定(リリース動作)
        IsDebug = False
        '除算を行い例外を発生させる（デバッグ動作のみ）
        Debug.Print(x \ y)
        ' Exit Function keeps the release path from falling into ErrHandler, which would set True.
        Exit Function
ErrHandler:
        '戻り値にTrueを設定(デバッグ動作)
        IsDebug = True
    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_CheckTblSystemSetting
    'Overview     : システムの設定テーブルが存在するかをチェック
    'Argument     : in_TableExist -> 返送フラグ
    'Return       : Ture(OK)/False(NG)
    '----------------------------------------------------------------------
    Public Function GF_CheckTblSystemSetting(ByRef out_TableExist As Boolean) As Boolean

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim blnReturn As Boolean

        blnReturn = False
        out_TableExist = False

        ' SQL Server's object_id is null when no object of that name exists, so the batch returns
        ' '1' or '0' in a single row.
        strSQL = "IF object_id('MstSystemSetting') IS not NULL SELECT '1' AS Result ELSE SELECT '0' AS Result"

        Try

            If Not db.GF_DBOpen() Then
                GoTo lbl_GF_CheckTblSystemSetting
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                GoTo lbl_GF_CheckTblSystemSetting
            End If

            odrMst.Read()

            ' The single row is read and compared as text. out_TableExist is True only for '1'.
            If odrMst.Item("Result") = "1" Then
                '存在する場合
                out_TableExist = True
            Else
                '存在しない場合
                out_TableExist = False
            End If

            ' True means only that the check ran. Whether the table exists is reported through
            ' out_TableExist.
            blnReturn = True

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)

            Err.Clear()

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try
lbl_GF_CheckTblSystemSetting:

        Return blnReturn

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_CheckSystemSetting
    'Overview     : システムの設定データがあるかをチェック
    'Argument     : 
    'Return       : Ture(OK)/False(NG)
    '----------------------------------------------------------------------
    Public Function GF_CheckSystemSetting(ByRef out_DataExist As Boolean) As Boolean

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim blnReturn As Boolean

        blnReturn = False
        out_DataExist = False

        strSQL = "SELECT COUNT(*) AS DataCnt"
        strSQL = strSQL & " FROM MstSystemSetting"

        Try

            If Not db.GF_DBOpen() Then
                GoTo lbl_GF_CheckSystemSetting
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                GoTo lbl_GF_CheckSystemSetting
            End If

            odrMst.Read()

            ' COUNT(*) without GROUP BY always returns one row, so Read is not checked. Any
            ' positive count sets out_DataExist.
            If odrMst.Item("DataCnt") > 0 Then
                '存在する場合
                out_DataExist = True
            Else
                '存在しない場合
                out_DataExist = False
            End If


            blnReturn = True

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)

            Err.Clear()

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try
lbl_GF_CheckSystemSetting:

        Return blnReturn

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_GetSystemSetting
    'Overview     : システムの設定テーブルの項目を返す
    'Argument     : 
    'Return       : Ture(OK)/False(NG)
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetSystemSetting() As Boolean

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim strColName As String = ""
        Dim blnReturn As Boolean
        Dim strAppSettingValue As String

        blnReturn = False

        strSQL = "SELECT *"
        strSQL = strSQL & " FROM MstSystemSetting"

        Try

            If Not db.GF_DBOpen() Then
                GoTo lbl_GF_GetSystemSetting
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                GoTo lbl_GF_GetSystemSetting
            End If

            ' The default connection global is set to the SQL Server data source name as soon as
            ' the read succeeds, even if later steps fail.
            g_strDefaultConnect = "DMC For SQLServer"


            Do Until Not odrMst.Read()

                ' ApplicationSetting 0, 1 and 2 each select a fixed form setup label. A null reads
                ' as 0, and any other value leaves g_strFormSetUp unchanged.
                strAppSettingValue = GS_NullToIIf(odrMst.Item("ApplicationSetting"), 0)


                If strAppSettingValue = "0" Then
                    g_strFormSetUp = "羅針盤"
                ElseIf strAppSettingValue = "1" Then
                    g_strFormSetUp = "らくらく"
                ElseIf strAppSettingValue = "2" Then
                    g_strFormSetUp = "コンバート"
                End If

                ' Each option column is first checked for existence over a separate connection
                ' while this reader stays open. A missing column shows a message and ends the
                ' function with False.
                If GF_ChkExistIniOptionRecord("Option_ShopChange") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    ' 0 or null gives the unavailable label; any other value gives the available
                    ' label.
                    g_strOption_ShopChange = IIf(GS_NullToIIf(odrMst.Item("Option_ShopChange"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_KozaGassanTougo") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_KozaGassanTougo = IIf(GS_NullToIIf(odrMst.Item("Option_KozaGassanTougo"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_Nyukin") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_Nyukin = IIf(GS_NullToIIf(odrMst.Item("Option_Nyukin"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_Point") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_Point = IIf(GS_NullToIIf(odrMst.Item("Option_Point"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_CollectCourse") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    ' The Option_CollectCourse column feeds g_strOption_Collect.
                    g_strOption_Collect = IIf(GS_NullToIIf(odrMst.Item("Option_CollectCourse"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_Convenience") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_Convenience = IIf(GS_NullToIIf(odrMst.Item("Option_Convenience"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_DeliJissekiDaihai") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_DeliJissekiDaihai = IIf(GS_NullToIIf(odrMst.Item("Option_DeliJissekiDaihai"), 0) = 0, "使用不可能", "使用可能")
                End If

                If GF_ChkExistIniOptionRecord("Option_CreditCard") = False Then
                    blnReturn = False
                    GoTo lbl_GF_GetSystemSetting
                Else
                    g_strOption_CreditCard = IIf(GS_NullToIIf(odrMst.Item("Option_CreditCard"), 0) = 0, "使用不可能", "使用可能")
                End If

                ' Only the first row of MstSystemSetting is used.
                Exit Do

            Loop
            ' Also True when the table has no rows; in that case only g_strDefaultConnect was
            ' changed.
            blnReturn = True

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("エラー番号 " & CStr(Err.Number) & ":" & Err.Description)

            Err.Clear()

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try
lbl_GF_GetSystemSetting:

        Return blnReturn

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_ChkExistIniOptionRecord
    'Overview     : システム設定マスタレコードのオプション設定カラム存在チェック
    'Argument     : strColumnName --> カラム名
    'Return       : Ture(OK)/False(NG)
    '------------------------------------------------------------------------------------------------------
    Public Function GF_ChkExistIniOptionRecord(ByVal strColumnName As String) As Boolean

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim blnReturn As Boolean

        blnReturn = False

        ' Looks for a column named strColumnName on the user table MstSystemSetting in the SQL
        ' Server system tables. The batch returns '0' when the column is missing and '1' when it
        ' is present. The name is inserted as given.
        strSQL = "IF NOT EXISTS(SELECT o.name, c.name FROM SYSCOLUMNS c, SYSOBJECTS o"
        strSQL = strSQL & " WHERE c.id = o.id AND o.type = 'U' AND o.name = 'MstSystemSetting' AND c.name = '" & strColumnName & "')"
        strSQL = strSQL & " SELECT '0' ELSE SELECT '1'"

        Try

            If Not db.GF_DBOpen() Then
                GF_ChkExistIniOptionRecord = False
                GoTo lbl_GF_ChkExistIniOptionRecord
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                GF_ChkExistIniOptionRecord = False
                GoTo lbl_GF_ChkExistIniOptionRecord
            End If

            odrMst.Read()

            ' Missing column: a message asking the user to contact support is shown and False is
            ' returned.
            If odrMst.Item(0) = "0" Then

                Call GS_OkOnlyExclamationMSG("システムのオプション設定が行われていません。" + vbCrLf + "申し訳ありませんが画面はそのままで" + vbCrLf + "（株）サンプルシステムサポートまでご連絡下さい。" + vbCrLf + "　営業時間 午前9：00～午後5：00" + vbCrLf + "　(日曜、祝日、年末年始は除きます)")

                GF_ChkExistIniOptionRecord = False
                GoTo lbl_GF_ChkExistIniOptionRecord
            End If

        Catch ex As Exception

            Call GS_OkOnlyCriticalMSG("GF_ChkExistIniOptionRecord()関数フェーズ1でエラーが発生しました" & vbCrLf & "エラーNo:" & CStr(Err.Number) & vbCrLf & "内容: " & Err.Description)

            GF_ChkExistIniOptionRecord = False
            GoTo lbl_GF_ChkExistIniOptionRecord

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()

        End Try

        ' Reached only when the column exists. Every failure path jumps past this line with False.
        GF_ChkExistIniOptionRecord = True
        Exit Function

lbl_GF_ChkExistIniOptionRecord:

    End Function

    '2014_10_27_1.11to2.1 SystemSetting.iniの存在のチェック
    '->ボタン等の初期化の前にSystemSetting.iniが存在するか調べる為GF_ChkExistIniFileから名称を変更した関数

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_ToolChkExistIniFile
    'Overview     : SystemSetting.iniの存在のチェック
    'Argument     : 
    'Return       : True(OK)/False(NG)
    '------------------------------------------------------------------------------------------------------
    Public Function GF_ToolChkExistIniFile() As Boolean

        ' Checks for SystemInstall.ini in the application's startup folder.
        GF_ToolChkExistIniFile = (System.IO.File.Exists(Application.StartupPath & "\SystemInstall.ini"))

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_FileRead
    'Overview     : 指定した設定項目の値を読み込む
    'Argument     : in_strItemName --> 設定項目名
    'Return       : 設定項目の値(StringBuilder)
    '------------------------------------------------------------------------------------------------------
    Public Function GF_ToolFileRead(ByVal in_strItemName As String) As String

        Dim s As New StringBuilder(255)

        ' Reads key in_strItemName of section InstallPassInfo from SystemInstall.ini, using the
        ' text Nothing as the marker for a missing value.
        GetPrivateProfileString("InstallPassInfo", in_strItemName, "Nothing", s, s.Capacity, Application.StartupPath & "\SystemInstall.ini")

        ' The marker is turned into an empty string, so a key whose stored value is literally
        ' Nothing also reads as empty.
        GF_ToolFileRead = IIf(s.ToString = "Nothing", "", s.ToString)

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_ToolGet_Option_Setting
    'Overview     : 初期設定ファイルの初期設定パスワードを返す
    'Argument     : 
    'Return       : 初期設定パスワード
    '------------------------------------------------------------------------------------------------------
    Public Function GF_ToolGet_Option_Setting() As String

        GF_ToolGet_Option_Setting = ""

        ' Without the ini file the result is empty; otherwise the InstallPass key is read.
        If GF_ToolChkExistIniFile() = True Then
            GF_ToolGet_Option_Setting = GF_ToolFileRead("InstallPass")
        Else
            GF_ToolGet_Option_Setting = ""
        End If

    End Function

    '------------------------------------------------------------------------------------------------------
    'Sub/Function : GF_GetClientInfo
    'Overview     : FieldNoをキーにしてクライアント管理マスタからの転送先フォルダを取得する
    '             : 成功した場合はTrue , 失敗した場合はFalseを返す
    '               引数１－クライアントID
    '               引数２－クライアントCD
    '               引数３－クライアント名称
    'Argument     :
    'Return       : Ture(OK)/False(NG)
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetClientInfo(ByVal intClientID As Integer, _
                                     ByRef strClientCD As String, _
                                     ByRef strClientName As String) As Boolean

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""

        GF_GetClientInfo = False

        ' Looks up one client by ClientID within the id in gintHanbaitenId.
        strSQL = " SELECT ClientCD, ClientName FROM TblClient "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ClientID = " & intClientID

        Try

            If Not db.GF_DBOpen() Then
                ' Throwing sends open and read failures to Catch, which returns False; Finally
                ' closes either way.
                Throw New Exception
            End If

            If Not db.GF_DBReader(strSQL, odrMst) Then
                Throw New Exception
            End If

            ' No matching row still returns True with both outputs unchanged. A null ClientCD or
            ' ClientName cannot convert to String, so it returns False through Catch.
            If odrMst.HasRows Then
                odrMst.Read()
                strClientCD = odrMst.Item("ClientCD")
                strClientName = odrMst.Item("ClientName")
            End If

            Return True

        Catch ex As Exception

            Return False

        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()
        End Try

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_GetBackUpFolderPass
    'Overview     : バックアップ出力先フォルダを取得する
    'Argument     : 
    'Return       : True(OK)/False(NG)
    '----------------------------------------------------------------------
    Public Function GF_GetBackUpFolderPass() As Boolean

        Dim db As New clsDB
        Dim strPass As String = ""
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""

        GF_GetBackUpFolderPass = False


        ' Reads the backup location of shop 1 for the id in gintHanbaitenId.
        strSQL = "Select Shop_BackUpOutputDrive "
        strSQL += "FROM MstShop "
        strSQL += "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL += "AND Shop_ID = 1 "

        If db.GF_DBOpen() = False Then
            Return False
        End If

        If db.GF_DBReader(strSQL, odrMst) = False Then
            db.GS_DBClose()
            Return False
        End If

        Try

            ' With several rows, the last one read wins. With none, g_strBackUpPass is set to an
            ' empty string.
            Do Until Not odrMst.Read()
                strPass = odrMst.Item("Shop_BackUpOutputDrive")
            Loop

            g_strBackUpPass = strPass

        Catch ex As Exception
            ' A null column value cannot convert to String; the exception returns False and leaves
            ' g_strBackUpPass as it was.
            Return False
        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()
        End Try

        Return True


    End Function


    '----------------------------------------------------------------------
    'Sub/Function : GF_GetSystemName
    'Overview     : MstSystemSetting テーブル 最終のADDDATEのデータにてシステム名称取得
    'Argument     : in_strSystemName--システム名称を返す引き数指定
    'Return       : TRUE(OK)　/　FALSE(NG)
    '----------------------------------------------------------------------
    Public Function GF_GetSystemName(ByRef out_strSystemName As String) As Boolean

        Dim iAp As Integer = 0

        Dim db As New clsDB
        Dim odrMst As Odbc.OdbcDataReader = Nothing
        Dim strPass As String = ""
        Dim strSQL As String = ""

        GF_GetSystemName = False


        ' Rows come newest ADDDATE first, so the first row read is the latest setting.
        strSQL = "Select ApplicationSetting "
        strSQL = strSQL & "FROM MstSystemSetting ORDER BY ADDDATE DESC"

        If db.GF_DBOpen() = False Then
            Return False
        End If

        If db.GF_DBReader(strSQL, odrMst) = False Then
            db.GS_DBClose()
            Return False
        End If

        Try

            Do Until Not odrMst.Read()
                iAp = GS_NullToIIf(odrMst.Item("ApplicationSetting"), 0)
                Exit Do
            Loop

            ' 0, or no row at all, gives the first system name, 1 gives the second, and anything
            ' else gives an unknown-system label.
            If iAp = 0 Then
                out_strSystemName = "宅配羅針盤Light"
            ElseIf iAp = 1 Then
                out_strSystemName = "らくらくぎゅうにゅう屋さんV3"
            Else
                out_strSystemName = "システム不明"
            End If

        Catch ex As Exception
            Return False
        Finally
            db.GS_DRClose(odrMst)
            db.GS_DBClose()
        End Try

        Return True

    End Function

    '----------------------------------------------------------------------
    'Sub/Function : GF_MakeBackup_ForSQLServer_Tool
    'Overview     : バックアップファイルを作成する（フォルダがない場合は作成して）
    'Argument     : 
    'Return       : TRUE(OK) / FALSE(NG)
    '----------------------------------------------------------------------
    Public Function GF_MakeBackup_ForSQLServer_Tool() As Boolean

        Dim db As New clsDB
        Dim strSQL As String = ""
        Dim strPass As String = ""
        Dim strBackUpDataFullPass As String = ""
        Dim strBackUpFilePass As String = ""
        Dim strFileName As String = ""

        ' When both the global login ID and password are empty, the function ends at once and
        ' returns the Boolean default False.
        If gstrIDName = "" And gstrPass = "" Then
            'バックアップ処置は終了する
            Exit Function
        End If

        strSQL = ""

        Try

            ' GF_GetBackUpFolderPass fills g_strBackUpPass, which every path below builds on. If
            ' it fails, the function ends with False.
            If GF_GetBackUpFolderPass() Then

                '　格納フォルダが存在するかチェック
                If System.IO.Directory.Exists(g_strBackUpPass) = False Then
                    ' CreateDirectory also creates any missing parent folders, and an unreachable
                    ' drive raises into Catch.
                    System.IO.Directory.CreateDirectory(g_strBackUpPass)
                End If

                'システム名称の取得
                Dim strSystemName As String = ""
                If GF_GetSystemName(strSystemName) = False Then
                    '失敗した場合は終了する
                    Exit Function
                End If

                'バックアップデータ格納フォルダ作成
                strBackUpFilePass = g_strBackUpPass

                ' The output folder is <backup>\<system name>\TaxTool. A separator is added only
                ' when g_strBackUpPass lacks a trailing backslash.
                If GFStr_Right(g_strBackUpPass, 1) = "\" Then
                    strBackUpFilePass = strBackUpFilePass & strSystemName & "\TaxTool"
                Else
                    strBackUpFilePass = strBackUpFilePass & "\" & strSystemName & "\TaxTool"
                End If

                '　格納フォルダが存在するかチェック
                If System.IO.Directory.Exists(strBackUpFilePass) = False Then
                    System.IO.Directory.CreateDirectory(strBackUpFilePass)
                End If
                strBackUpFilePass = strBackUpFilePass & "\"

                ' File names begin with the local time as yyyyMMdd_HHmmss, e.g. 20240401_093000,
                ' so runs in different seconds write different files.
                strFileName = Format(Now, "yyyyMMdd_HHmmss") & "Tool_DMC.bak"
                strBackUpDataFullPass = strBackUpFilePass & strFileName

                If db.GF_DBOpen() = False Then
                    Return False
                End If

                ' The database name comes from db.DBName, and only the path has its quotes
                ' doubled. INIT overwrites any backup sets already in that file, and STATS = 10
                ' reports progress at every 10 percent.
                strSQL = "BACKUP DATABASE [" & db.DBName & "] TO  DISK = N'" & GF_SingleQuato(strBackUpDataFullPass)
                strSQL = strSQL & "' WITH NOFORMAT, INIT,  NAME = N'" & strFileName
                strSQL = strSQL & "', SKIP, NOREWIND,  STATS = 10"
                'SKIP       : 有効期間の確認をしない
                'NOREWIND   : テープは巻き戻さない

                If db.GF_DBExecute(strSQL, True) = False Then
                    Return False
                End If

                ' The full path is published only after the backup command succeeds.
                g_strBackUpDataFullPass = strBackUpDataFullPass

            Else
                Exit Function
            End If

        Catch ex As Exception

            ' Error number 76 gets the message about an unconnected external backup device; other
            ' errors show their own description.
            If Err.Number = 76 Then
                Call GS_OkOnlyInfoMSG("外付けバックアップ装置が接続されていない為にバックアップ出来ませんでした。")
            Else
                Call GS_OkOnlyInfoMSG(Err.Description)
            End If
            Return False

        Finally
            ' The connection is closed on every exit from the Try, including the Return
            ' statements.
            db.GS_DBClose()
        End Try

        Return True

    End Function

#End Region

End Module
