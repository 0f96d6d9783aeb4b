' Keeps a client's course history as an array of records with a movable cursor, plus a second
' record array for collection-side courses with its own cursor and count. GetCourseLog resets the
' main cursor and count, queries the client's history joined to the course master over ODBC, and
' appends one record per row through Add, so the cursor ends on the last row loaded. To read from
' the first record, call FirstData, read the current record through the properties, and step with
' NextData up to DataCount. The _Col properties work the same way on the second array, which in
' this class grows only through Add_Col and is filled only through its setters, never by
' GetCourseLog.
Option Explicit On

Imports ChangeSyohinAndPrice.clsDaityoCourseRireki
Imports System.Data.Odbc

''' <summary>
''' Every property other than ClientID and DataCount indexes an array at its cursor, so before any
''' Add or Add_Col the array is still Nothing and access throws NullReferenceException.
''' </summary>
Public Class clsDaityoCourseRireki
#Region "列挙体"
    '=====================================================
    'モジュール名：enuDeliveryKBN
    'モジュール説明：コース配信区分：1=第一、2=第二
    '作成日付：2010/05/19
    '=====================================================
    Public Enum enuDeliveryKBN
        ''' <summary>
        ''' Matches the DeliveryCourseKBN column read in GetCourseLog; ViewDeliveryKBNLog shows 第一
        ''' only for 1.
        ''' </summary>
        FIRST_CORSE = 1
        SECOND_CORSE = 2
    End Enum

    ''' <summary>
    ''' GetCourseLog writes the integer value straight into its Course_Kubun filter, 0 for delivery
    ''' and 1 for collection courses.
    ''' </summary>
    Public Enum enuCourseKBN
        DELIVERY_CORSE = 0
        COLLECT_CORSE = 1
    End Enum
#End Region

#Region "構造体"
    '=====================================================
    'モジュール名：usrCourseRireki
    'モジュール説明：コース履歴情報
    '作成日付：2010/05/19
    '=====================================================
    Private Structure usrCourseRireki
        Dim intCourseRirekiID As Integer
        Dim enuCouKbn As enuCourseKBN
        ''' <summary>
        ''' A Date left at its default value is what the View properties show as an empty string.
        ''' </summary>
        Dim dteStartYMD As Date
        Dim dteEndYMD As Date
        Dim intCourseID As Integer
        Dim strCourseName As String
        Dim strCourseCD As String
        Dim enuDeliKBN As enuDeliveryKBN
    End Structure
#End Region

    'コース履歴情報
    Private p_usrCouRireki() As usrCourseRireki
    ''' <summary>
    ''' Cursor into p_usrCouRireki; after GetCourseLog it rests on the last row, and NextData can
    ''' move it to one past the last.
    ''' </summary>
    Private p_intDataInx As Integer
    ''' <summary>
    ''' Number of valid entries. After a reload that returns no rows, the array keeps its earlier
    ''' elements while this stays 0, so DataCount, not the array length, decides which entries are
    ''' valid.
    ''' </summary>
    Private p_intDataCnt As Integer

    'コル・コース履歴情報
    Private p_usrColRireki() As usrCourseRireki
    ''' <summary>
    ''' Cursor and count for the collection array; PS_InitLog does not reset them, so Add_Col keeps
    ''' appending across GetCourseLog calls.
    ''' </summary>
    Private p_intColDataInx As Integer
    Private p_intColDataCnt As Integer

    'クライアントID
    Private p_intClientID As Integer

#Region "プロパティ"
    '=====================================================
    'モジュール名：ClientID
    'モジュール説明：クライアントID
    '作成日付：2010/01/28
    '=====================================================
    Public Property ClientID() As Integer
        Get
            ' Stored only; GetCourseLog filters by its own intSearchClientID argument, not by this
            ' value.
            Return p_intClientID
        End Get
        Set(ByVal value As Integer)
            p_intClientID = value
        End Set
    End Property

    '=====================================================
    'モジュール名：StartYMDLog
    'モジュール説明：開始年月日
    '作成日付：2010/05/19
    '=====================================================
    Public Property StartYMDLog() As Date
        Get
            Return p_usrCouRireki(p_intDataInx).dteStartYMD
        End Get
        Set(ByVal value As Date)
            p_usrCouRireki(p_intDataInx).dteStartYMD = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ViewStartYMDLog
    'モジュール説明：開始年月日
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ViewStartYMDLog() As String
        Get
            ' CDate(Nothing) is the default Date, January 1 of year 1, so an unset start date
            ' shows as an empty string instead of a formatted default date.
            If p_usrCouRireki(p_intDataInx).dteStartYMD = CDate(Nothing) Then
                Return ""
            Else
                ' Two-digit year, month and day with the current culture's date separator, e.g. 19
                ' May 2010 shows as 10/05/19 where that separator is a slash.
                Return Format(p_usrCouRireki(p_intDataInx).dteStartYMD, "yy/MM/dd")
            End If
        End Get
    End Property

    '=====================================================
    'モジュール名：EndYMDLog
    'モジュール説明：終了年月日
    '作成日付：2010/05/19
    '=====================================================
    Public Property EndYMDLog() As Date
        Get
            Return p_usrCouRireki(p_intDataInx).dteEndYMD
        End Get
        Set(ByVal value As Date)
            p_usrCouRireki(p_intDataInx).dteEndYMD = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ViewEndYMDLog
    'モジュール説明：終了年月日
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ViewEndYMDLog() As String
        Get
            ' Same empty-string rule as ViewStartYMDLog, applied to the end date of the record
            ' under the cursor.
            If p_usrCouRireki(p_intDataInx).dteEndYMD = CDate(Nothing) Then
                Return ""
            Else
                Return Format(p_usrCouRireki(p_intDataInx).dteEndYMD, "yy/MM/dd")
            End If
        End Get
    End Property

    '=====================================================
    'モジュール名：CourseID
    'モジュール説明：コースＩＤ
    '作成日付：2010/05/19
    '=====================================================
    Public Property CourseID() As Integer
        Get
            Return p_usrCouRireki(p_intDataInx).intCourseID
        End Get
        Set(ByVal value As Integer)
            p_usrCouRireki(p_intDataInx).intCourseID = value
        End Set
    End Property

    '=====================================================
    'モジュール名：CourseName
    'モジュール説明：コース名
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property CourseName() As String
        Get
            Return p_usrCouRireki(p_intDataInx).strCourseName
        End Get
    End Property

    '=====================================================
    'モジュール名：CourseCD
    'モジュール説明：コースコード
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property CourseCD() As String
        Get
            Return p_usrCouRireki(p_intDataInx).strCourseCD
        End Get
    End Property

    '=====================================================
    'モジュール名：DelivaryKBNLog
    'モジュール説明：コース配信区分
    '作成日付：2010/05/19
    '=====================================================
    Public Property DelivaryKBNLog() As enuDeliveryKBN
        Get
            Return p_usrCouRireki(p_intDataInx).enuDeliKBN
        End Get
        Set(ByVal value As enuDeliveryKBN)
            p_usrCouRireki(p_intDataInx).enuDeliKBN = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ViewDeliveryKBNLog
    'モジュール説明：コース配信区分
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ViewDeliveryKBNLog() As String
        Get
            ' Only FIRST_CORSE gives 第一; SECOND_CORSE and any other value, such as 0, give 第二.
            If p_usrCouRireki(p_intDataInx).enuDeliKBN = enuDeliveryKBN.FIRST_CORSE Then
                Return "第一"
            Else
                Return "第二"
            End If
        End Get
    End Property

    '=====================================================
    'モジュール名：StartYMDLog_Col
    'モジュール説明：開始年月日
    '作成日付：2010/05/19
    '=====================================================
    Public Property StartYMDLog_Col() As Date
        Get
            ' Reads the collection array at p_intColDataInx, which only Add_Col moves; no NextData
            ' or FirstData exists for this array.
            Return p_usrColRireki(p_intColDataInx).dteStartYMD
        End Get
        Set(ByVal value As Date)
            p_usrColRireki(p_intColDataInx).dteStartYMD = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ViewStartYMDLog_Col
    'モジュール説明：開始年月日
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ViewStartYMDLog_Col() As String
        Get
            ' Same empty-string rule as the main-array View properties, for the collection record
            ' under its cursor.
            If p_usrColRireki(p_intColDataInx).dteStartYMD = CDate(Nothing) Then
                Return ""
            Else
                Return Format(p_usrColRireki(p_intColDataInx).dteStartYMD, "yy/MM/dd")
            End If
        End Get
    End Property

    '=====================================================
    'モジュール名：EndYMDLog_Col
    'モジュール説明：終了年月日
    '作成日付：2010/05/19
    '=====================================================
    Public Property EndYMDLog_Col() As Date
        Get
            Return p_usrColRireki(p_intColDataInx).dteEndYMD
        End Get
        Set(ByVal value As Date)
            p_usrColRireki(p_intColDataInx).dteEndYMD = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ViewEndYMDLog_Col
    'モジュール説明：終了年月日
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ViewEndYMDLog_Col() As String
        Get
            If p_usrColRireki(p_intColDataInx).dteEndYMD = CDate(Nothing) Then
                Return ""
            Else
                Return Format(p_usrColRireki(p_intColDataInx).dteEndYMD, "yy/MM/dd")
            End If
        End Get
    End Property

    '=====================================================
    'モジュール名：ColCourseID
    'モジュール説明：コースＩＤ
    '作成日付：2010/05/19
    '=====================================================
    Public Property ColCourseID() As Integer
        Get
            Return p_usrColRireki(p_intColDataInx).intCourseID
        End Get
        Set(ByVal value As Integer)
            p_usrColRireki(p_intColDataInx).intCourseID = value
        End Set
    End Property

    '=====================================================
    'モジュール名：ColCourseName
    'モジュール説明：コース名
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ColCourseName() As String
        Get
            Return p_usrColRireki(p_intColDataInx).strCourseName
        End Get
    End Property

    '=====================================================
    'モジュール名：ColCourseCD
    'モジュール説明：コースコード
    '作成日付：2010/05/19
    '=====================================================
    Public ReadOnly Property ColCourseCD() As String
        Get
            Return p_usrColRireki(p_intColDataInx).strCourseCD
        End Get
    End Property

#End Region

#Region "添え字アクセス"
    '=====================================================
    'モジュール名：Add
    'モジュール説明：添え字を１つ追加
    '作成日付：2010/05/19
    '=====================================================
    Public Sub Add()
        ' Points the cursor at the slot about to be created: with a count of 2 the cursor becomes
        ' 2, ReDim Preserve makes indexes 0 to 2 and keeps the earlier entries, and the count
        ' becomes 3.
        p_intDataInx = p_intDataCnt

        ReDim Preserve p_usrCouRireki(p_intDataCnt)

        'データ件数を設定
        p_intDataCnt = p_usrCouRireki.Length
    End Sub

    '=====================================================
    'モジュール名：NextData
    'モジュール説明：選択テキストの添え字を加算するメソッド
    '作成日付：2010/08/02
    '=====================================================
    Public Sub NextData()
        ' The check lets the cursor reach DataCount, one past the last entry: with 3 entries a
        ' call at index 2 moves to 3 and only the next call throws, so a reader should stop after
        ' DataCount reads instead of reading after the final NextData.
        If p_intDataInx >= p_intDataCnt Then
            Throw New ArgumentOutOfRangeException
        Else
            p_intDataInx += 1
        End If
    End Sub

    '=====================================================
    'モジュール名：FirstData
    'モジュール説明：選択テキストの添え字を先頭にに移動
    '作成日付：2010/08/02
    '=====================================================
    Public Sub FirstData()
        ' Moves only the main cursor; with DataCount 0 the properties can still read a leftover
        ' element or throw, so check DataCount first.
        p_intDataInx = 0
    End Sub

    '=====================================================
    'モジュール名：DataCount
    'モジュール説明：選択テキストの添え字の最大数(項目数)
    '作成日付：2010/08/02
    '=====================================================
    Public ReadOnly Property DataCount() As Integer
        Get
            Return p_intDataCnt
        End Get
    End Property

    '=====================================================
    'モジュール名：PS_InitLog
    'モジュール説明：添え字とデータ件数を初期化する
    '作成日付：2010/05/19
    '=====================================================
    Private Sub PS_InitLog()
        ' Resets only the main counters; the array elements and the collection counters keep their
        ' values.
        p_intDataInx = 0
        p_intDataCnt = 0
    End Sub

    '=====================================================
    'モジュール名：Add_Col
    'モジュール説明：添え字を１つ追加
    '作成日付：2010/05/19
    '=====================================================
    Public Sub Add_Col()
        ' Same growth steps as Add on the collection array: with a count of 0 the cursor becomes
        ' 0, the array gets one element and the count becomes 1.
        p_intColDataInx = p_intColDataCnt

        ReDim Preserve p_usrColRireki(p_intColDataCnt)

        'データ件数を設定
        p_intColDataCnt = p_usrColRireki.Length
    End Sub
#End Region

#Region "インターフェイス関数"
    '=====================================================
    'モジュール名：GetCourseLog
    'モジュール説明：履歴をセットする
    '作成日付：2010/05/19
    '=====================================================
    Public Sub GetCourseLog(ByVal intSearchClientID As Integer, ByVal enuCourseKBN As enuCourseKBN, ByVal intShopID As Integer)
        '関数名 : GetCourseLog
        '引数 : intSearchClientID - IN - クライアントIDを指定
        '戻り値 : なし

        Dim clsDB As New clsDB
        Dim rdData As OdbcDataReader = Nothing
        Dim strSql As String

        ' The client, shop and HanbaitenID values are integers concatenated into the SQL text, so
        ' they need no quoting.
        strSql = "SELECT CourseRirekiID, DeliveryCourseKBN, CourseStartYMD, CourseEndYMD,"
        strSql &= " CourseID, Course_Name, Course_CD"
        strSql &= " FROM TblClientCourseRireki INNER JOIN MstCourse"
        ' Joining on both course ID and HanbaitenID keeps a course ID from matching a master row
        ' that belongs to another HanbaitenID.
        strSql &= " ON TblClientCourseRireki.CourseID = MstCourse.Course_ID"
        strSql &= " AND TblClientCourseRireki.HanbaitenID = MstCourse.HanbaitenID"
        strSql &= " WHERE ClientID = " & intSearchClientID

        '-------- ADD 2014/08/04 -------------------------------------------------------------------------------------
        If gstrVersionSeries = "1.6" Then
            ' Shop filters apply only when gstrVersionSeries is "1.6"; in other series neither
            ' ShopID column is filtered.
            If g_MltiBasedFlg Then
                ' With the master flag, both the course master and the history use intShopID;
                ' otherwise the master comes from shop 1 while the history still uses intShopID,
                ' e.g. intShopID 3 gives Course_ShopID = 1 and ShopID = 3.
                If g_MltiBasedMasterFlg Then
                    strSql &= " AND MstCourse.Course_ShopID = " & intShopID
                    strSql &= " AND TblClientCourseRireki.ShopID = " & intShopID
                Else
                    strSql &= " AND MstCourse.Course_ShopID = 1"
                    strSql &= " AND TblClientCourseRireki.ShopID = " & intShopID
                End If
            Else
                ' Without the multi-base flag intShopID is ignored and both tables are read for
                ' shop 1.
                strSql &= " AND MstCourse.Course_ShopID = 1"
                strSql &= " AND TblClientCourseRireki.ShopID = 1"
            End If
        End If
        '-------------------------------------------------------------------------------------------------------------

        strSql &= " AND MstCourse.HanbaitenID = " & gintHanbaitenId
        ' Both tables are limited to the global gintHanbaitenId, whatever the arguments are.
        strSql &= " AND TblClientCourseRireki.HanbaitenID = " & gintHanbaitenId
        ' The enum is written as its integer, so DELIVERY_CORSE selects Course_Kubun 0 and
        ' COLLECT_CORSE selects 1.
        strSql &= " AND TblClientCourseRireki.Course_Kubun = " & CInt(enuCourseKBN)
        ' First-course rows come before second-course rows, each group with the highest
        ' CourseRirekiID first: rows (2,7), (1,5), (1,9) as (kubun, ID) load as (1,9), (1,5),
        ' (2,7).
        strSql &= " ORDER BY DeliveryCourseKBN, CourseRirekiID DESC"

        ' A failed open, a failed read or any exception leaves the method silently. Earlier
        ' rows are cleared first, so callers cannot tell a failure from an empty
        ' history.
        PS_InitLog()
        ' An exception part-way through the rows keeps the records already added, and DataCount
        ' includes them.
        Try
            'DB Open
            If clsDB.GF_DBOpen() = False Then
                Exit Sub
            End If

            'データ有無のチェック用にデータセットを取得する
            If clsDB.GF_DBReader(strSql, rdData, CType(-1, CommandBehavior)) = False Then
                'データが取得できなかったらリターン
                Exit Sub
            End If

            ' Add moves the cursor to each new row, so after loading it rests on the last row.
            ' Call FirstData before reading. Entries held before this call were cleared above.
            Do Until Not rdData.Read()
                '履歴情報の取得件数分ループ処理を行う

                'インスタンス(変数の配列)を追加
                Add()

                ' Add has just pointed p_intDataInx at the new slot, so this block fills the newly
                ' created record.
                With p_usrCouRireki(p_intDataInx)

                    .intCourseRirekiID = GS_NullToIIf(rdData("CourseRirekiID"), 0)
                    .enuDeliKBN = GS_NullToIIf(rdData("DeliveryCourseKBN"), 0)
                    ' The stored date column passes through GF_IntToDate before landing in the
                    ' Date field; the View properties show an empty string only when that result
                    ' equals the default Date.
                    .dteStartYMD = GF_IntToDate(GS_NullToIIf(rdData("CourseStartYMD"), 0))
                    .dteEndYMD = GF_IntToDate(GS_NullToIIf(rdData("CourseEndYMD"), 0))
                    .intCourseID = GS_NullToIIf(rdData("CourseID"), 0)
                    .strCourseName = GS_NullToIIf(rdData("Course_Name"), "")
                    .strCourseCD = GS_NullToIIf(rdData("Course_CD"), "")

                End With
            Loop
        Catch exp As Exception
            'エラーの場合
            Exit Sub
        Finally
            ' Finally also runs after the Exit Sub lines in the Try, so both close calls happen on
            ' every path, including when the open failed and rdData is still Nothing.
            clsDB.GS_DRClose(rdData)
            'DB Close
            clsDB.GS_DBClose()
        End Try
    End Sub
#End Region
End Class
