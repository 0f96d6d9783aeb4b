''' <summary>
''' Prints a client product list from the settings passed in a ReportPrintInfo value, and also
''' provides helpers that join array items into comma-separated text. PrintOut first makes sure the
''' WrkCSV_List work table exists, creating it through PS_MakeWrkTable if it is missing. It then
''' hands the same settings to a clsPrintClientList instance, first to GF_RouteCourseData and then
''' to its PrintOut, and stops with False at the first step that fails. After both steps succeed it
''' forces garbage collection and waits one second before returning True.
''' </summary>
Public Class clsPrintReportsMain

#Region " [ Declare ] "

    'レポートの種類
    Public Enum ReportPrintKind
        ''' <summary>
        ''' Values run from 0 to 3, and the LIST_KIND_CLIENT_* constants below repeat values 0 to 2
        ''' as plain Integers, so the two sets have to be kept matching by hand; value 3 has no
        ''' constant.
        ''' </summary>
        ClientList_Price = 0                    '得意先別商品リスト
        ClientList_Change = 1
        ClientList_Multiple = 2
        ClientList_NotChange = 3
    End Enum

    ''' <summary>
    ''' CourseKind and PrintSort have the same member names and values, but they are separate types,
    ''' so a value of one needs a conversion before it can be used as the other.
    ''' </summary>
    Public Enum CourseKind
        haitatsu = 0
        Syukin = 1
    End Enum

    'プレビューか印刷か
    Public Enum PrintMode
        Print = 0
        Preview = 1
    End Enum

    'Mod_Commonministのプリント用に変更
    Structure ReportPrintInfo
        ''' <summary>
        ''' ReportPrintInfo is a structure, so passing it ByVal copies its scalar fields.
        ''' </summary>
        Dim intShopID As Integer
        ''' <summary>
        ''' Array fields are reference types, so a copy of the structure still points to the same
        ''' arrays, and both are Nothing until something assigns them.
        ''' </summary>
        Dim intHaitatsuCourseId() As Integer
        Dim intSyohinID() As Integer
        Dim blnAfterCheck As Boolean
        Dim blnSpotOnly As Boolean
        Dim enuPrintMode As PrintMode
        Dim enuPrintKind As ReportPrintKind
        Dim strBaseDay As String
    End Structure

    'レポートのソート順
    Public Enum PrintSort
        haitatsu = 0
        Syukin = 1
    End Enum

    ''' <summary>
    ''' These constants repeat ReportPrintKind values 0 to 2 as Integers, for code that compares raw
    ''' numbers instead of the enum.
    ''' </summary>
    Public Const LIST_KIND_CLIENT_PRICE As Integer = 0  'クライアントリストkind=0　価格
    Public Const LIST_KIND_CLIENT_CHANGE As Integer = 1    　　　　　　　　　　　　 '=1　変更
    Public Const LIST_KIND_CLIENT_MULTIPLE As Integer = 2  　　　　　　　　　　　　 '=2　分離

#End Region

#Region " [ ControlFunction ] "

    ''' <summary>
    '''  得意先別商品リストをプリント
    ''' </summary>
    ''' <returns>成功時True</returns>
    ''' <remarks></remarks>
    ''' <hisitory>
    '''1.0　2007.06.07　作成　
    ''' </history>
    Public Function PrintOut(ByVal sttInfo As ReportPrintInfo) As Boolean

        Dim blnRtn As Boolean
        Dim clsCsv As clsCsvOutput
        Dim clsDBCon As clsDB
        Dim clsPrintClient As New clsPrintClientList
        Dim dr As System.Data.Odbc.OdbcDataReader
        Dim strSQL As String
        Dim strWork As String = ""

        clsDBCon = New clsDB
        dr = Nothing
        strSQL = ""
        clsCsv = New clsCsvOutput

        ''ワークテーブルが無ければ作成
        If GF_TableCheck("WrkCSV_List") = False Then
            ' The table is created only when the check says it is absent, so a change to the
            ' column list in PS_MakeWrkTable does not reach a table that already exists.
            ' PS_MakeWrkTable reports its own failure with a message and returns nothing, so
            ' execution continues to the printing steps either way.
            PS_MakeWrkTable()
        End If

        ''CSV対象地域のデータをプリント
        blnRtn = clsPrintClient.GF_RouteCourseData(sttInfo)
        ' The data step must succeed before printing; on failure the method returns False and the
        ' print call is never made. Both calls use the same clsPrintClientList instance and the
        ' same sttInfo.
        If blnRtn = False Then
            Return False
        End If

        ' The result of the print step is passed straight back, so a False here is the caller's
        ' only sign of which stage failed.
        blnRtn = clsPrintClient.PrintOut(sttInfo)
        If blnRtn = False Then
            Return False
        End If

        ' The second Collect reclaims objects whose finalizers ran during
        ' WaitForPendingFinalizers. The Sleep then blocks the calling thread for one second on
        ' every successful print.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        System.Threading.Thread.Sleep(1000)

        ' True is reached only when both clsPrintClientList steps returned True.
        Return True
    End Function

#End Region

#Region " [ PrivateFunction ] "

    ''' <summary>
    ''' ワークテーブルの作成
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' Create 2007.06.26
    ''' </history>
    Private Sub PS_MakeWrkTable()

        Dim clsDB As New clsDB
        Dim strCmmTxt As String = ""

        ' The CREATE TABLE text is built one column at a time. Columns with a fixed type are
        ' written once, while text columns are written twice: text(n) when g_strDataSource exactly
        ' equals "DMC For Access", and varchar/nvarchar otherwise. A new text column has to be
        ' added to both branches.
        strCmmTxt = strCmmTxt & "CREATE TABLE WrkCSV_List("
        strCmmTxt = strCmmTxt & vbTab & "HanbaitenID int NULL,"
        If g_strDataSource = "DMC For Access" Then
            strCmmTxt = strCmmTxt & vbTab & "ShopAndCourse_CD text(12) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Shop_CD text(4) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Shop_Name text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Course_CD text(4) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Course_Name text(20) NULL,"
        Else
            strCmmTxt = strCmmTxt & vbTab & "ShopAndCourse_CD varchar(12) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Shop_CD varchar(4) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Shop_Name varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Course_CD varchar(4) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Course_Name varchar(20) NULL,"
        End If
        strCmmTxt = strCmmTxt & vbTab & "DeliveryJun int NULL,"
        If g_strDataSource = "DMC For Access" Then
            strCmmTxt = strCmmTxt & vbTab & "MapNo text(6) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "BoxPosition text(20) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Notes1 text(30) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "ClientCDAndCK_CD text(8) NULL,"
        Else
            strCmmTxt = strCmmTxt & vbTab & "MapNo varchar(6) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "BoxPosition varchar(20) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Notes1 varchar(30) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "ClientCDAndCK_CD varchar(8) NULL,"
        End If
        strCmmTxt = strCmmTxt & vbTab & "ClientID int NULL,"
        If g_strDataSource = "DMC For Access" Then
            strCmmTxt = strCmmTxt & vbTab & "ClientCD text(6) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "ClientName text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Address text(100) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Tel1 text(14) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "CK_CD text(10) NULL,"
        Else
            strCmmTxt = strCmmTxt & vbTab & "ClientCD varchar(6) NULL,"
            ' On the non-Access branch, ClientName and Address use nvarchar while the other text
            ' columns use varchar.
            strCmmTxt = strCmmTxt & vbTab & "ClientName nvarchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Address nvarchar(100) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "Tel1 varchar(14) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "CK_CD varchar(10) NULL,"
        End If
        strCmmTxt = strCmmTxt & vbTab & "Syo_ID int NULL,"
        If g_strDataSource = "DMC For Access" Then
            strCmmTxt = strCmmTxt & vbTab & "Syo_CD text(7) NULL,"
            ' Two spaces are used here instead of vbTab; either one is only whitespace between
            ' column definitions in the SQL.
            strCmmTxt = strCmmTxt & "  Syo_Name text(24) NULL,"
        Else
            strCmmTxt = strCmmTxt & vbTab & "Syo_CD varchar(7) NULL,"
            strCmmTxt = strCmmTxt & "  Syo_Name varchar(24) NULL,"
        End If
        strCmmTxt = strCmmTxt & vbTab & "Price int NULL,"
        strCmmTxt = strCmmTxt & vbTab & "Syo_SortNo int NULL,"
        If g_strDataSource = "DMC For Access" Then
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_1 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_2 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_3 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_4 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_5 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_6 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_7 text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_1 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_2 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_3 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_4 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_5 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_6 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_7 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_1 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_2 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_3 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_4 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_5 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_6 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_7 text(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryWay text(255) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryDateInfo text(255) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryHolidayWay text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "PCNAME text(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "USERNAME text(50) NULL,"
        Else
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_1 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_2 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_3 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_4 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_5 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_6 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuValue_7 varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_1 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_2 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_3 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_4 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_5 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_6 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuCol_7 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_1 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_2 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_3 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_4 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_5 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_6 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "HonsuColWeek_7 varchar(2) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryWay varchar(255) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryDateInfo varchar(255) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "DeliveryHolidayWay varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "PCNAME varchar(50) NULL,"
            strCmmTxt = strCmmTxt & vbTab & "USERNAME varchar(50) NULL,"
        End If
        strCmmTxt = strCmmTxt & "  SpotFlg int NULL,"
        strCmmTxt = strCmmTxt & "  SpotYMD int NULL,"
        strCmmTxt = strCmmTxt & "  SpotItemCnt int NULL,"
        ' ContractID is the last column and has no trailing comma. Any column added after it must
        ' add a comma to this line, or the statement will not parse.
        strCmmTxt = strCmmTxt & vbTab & "ContractID int NULL"
        strCmmTxt = strCmmTxt & ")"

        Try

            ' A failed open or execute throws, which sends control to the Catch message. The
            ' Finally block runs in every case, so GS_DBClose is called even when the open itself
            ' failed.
            If clsDB.GF_DBOpen() = False Then Throw New Exception
            If clsDB.GF_DBExecute(strCmmTxt, False) = False Then Throw New Exception

        Catch ex As Exception
            ' Err.Clear resets the Visual Basic Err object, so the failure leaves no error state
            ' behind; the user sees only the message box.
            Err.Clear()
            GS_OkOnlyInfoMSG("ワークテーブルの作成に失敗しました。")
        Finally
            clsDB.GS_DBClose()
        End Try

    End Sub

#End Region

#Region " [ Public Function ] "
    ''' <summary>
    '''　配列のアイテムをカンマ区切りにする
    ''' </summary>
    ''' <returns>String (値1,値2,・・・)</returns>
    '''<hisitory>
    ''' 1.0  2005.7.20  作成
    ''' </history>
    Public Function GF_GetArrayToCommaTxt( _
                ByVal strValue() As String, _
                ByVal blnSQ As Boolean _
) As String

        ' The String overload joins strValue(0) through strValue(UBound). For example, {"A","B"}
        ' with blnSQ True gives 'A','B', and with blnSQ False gives A,B. An empty array has UBound
        ' of -1, so the loop does not run and the result is "". A Nothing array makes UBound
        ' throw.
        Dim i As Integer                        '
        Dim intArraySize As Integer             ' 配列es長さ
        Dim strCommaTxt As String = ""          ' 戻り値
        ' The quote text is placed on both sides of every item, so turning blnSQ on or off affects
        ' all items together.
        Dim strBlnSQ As String                  ' シングルコーテーション

        ''文字列にシングルコーテーションをつけるときはS/Qにする
        If blnSQ = True Then
            strBlnSQ = "'"
        Else
            strBlnSQ = ""
        End If


        intArraySize = UBound(strValue)
        For i = 0 To intArraySize
            ' The first item is written without a leading comma, and every later item is written
            ' with one, so the result never has a leading or trailing comma.
            If i = 0 Then
                strCommaTxt = strCommaTxt & strBlnSQ & strValue(i) & strBlnSQ
            Else
                strCommaTxt = strCommaTxt & "," & strBlnSQ & strValue(i) & strBlnSQ
            End If
        Next i

        '''   カンマ区切り文字列返却
        Return strCommaTxt
    End Function

    '===============================================================================
    '   機能　：　配列のアイテムをカンマ区切りにする
    '　　引数　：　intValue - 値の配列、blnSQ - シングルコーテーションの有無
    '   戻り値　:   String (値1,値2,・・・)
    '===============================================================================
    Public Function GF_GetArrayToCommaTxt( _
                ByVal intValue() As Integer, _
                ByVal blnSQ As Boolean _
) As String

        ' The Integer overload is chosen when the caller passes an Integer array. It follows the
        ' same loop as the String version, with CStr turning each number into text. For example,
        ' {3,15} with blnSQ False gives 3,15, and with blnSQ True gives '3','15'.
        Dim i As Integer                        '
        Dim intArraySize As Integer             ' 配列es長さ
        Dim strCommaTxt As String = ""          ' 戻り値


        Dim strSQ As String         '""でシングルコーテーションの有り無し

        If blnSQ = True Then
            strSQ = "'"
        Else
            strSQ = ""
        End If

        ' An empty array gives UBound of -1 and the result is "". Callers that build an IN list
        ' from the result receive an empty string in that case.
        intArraySize = UBound(intValue)
        For i = 0 To intArraySize
            If i = 0 Then
                strCommaTxt = strCommaTxt & strSQ & CStr(intValue(i)) & strSQ
            Else
                strCommaTxt = strCommaTxt & "," & strSQ & CStr(intValue(i)) & strSQ
            End If
        Next i

        '''   カンマ区切り文字列返却
        Return strCommaTxt
    End Function

#End Region

End Class
