' Wraps one ODBC connection to one of two named data sources and runs SQL text through it. Most
' failures are shown in a critical message box, and the method returns False instead of throwing.
' The plain path is: GF_DBOpen, then GF_DBReader, GF_DBExecute or GF_DBAdapter, then GS_DRClose
' for each reader and GS_DBClose for the connection. The grid, combo and list box helpers do that
' whole open-fill-bind-close sequence in one call. Transactional work uses GS_SetTransaction, then
' the GF_Tran* methods that attach the held transaction to their command, then
' GS_TransactionCommit or GS_TransactionRollback. The ID helpers keep a counter row per table in
' MstNumberManagement, and stored procedures are assembled step by step on one held command.
Imports System.Data.Odbc

'***************************************************************************
' クラス名    ：   clsDB
' 機能        ：   データベース関連操作クラス
' 備考        ：   データベース関連操作を行うモジュールを定義する。
'
' 変更履歴    ：                  ***********************************************
Public Class clsDB
    Implements IDisposable
    ''' <summary>
    ''' The single connection used by every method of this instance. Each GF_DBOpen call replaces it
    ''' with a new object, and GS_DBClose or Dispose sets it back to Nothing, so every query method
    ''' needs an open call first.
    ''' </summary>
    Dim conn As OdbcConnection                      'ODBCコネクションオブジェクト

    '内部参照用トランザクション操作オブジェクト
    Private p_Transaction As OdbcTransaction

    ''' <summary>
    ''' Command built up across GS_Start*StoredProcedure, the parameter setters,
    ''' GS_RunStoredProcedure, GF_GetParameters and GS_EndStoredProcedure. It is shared, so only one
    ''' procedure call can be assembled at a time per instance.
    ''' </summary>
    Private p_cmd As OdbcCommand

    'データソース定数
    Public Const CS_DATA_SOURCE_ACCESS As String = "DMC For Access"             '接続DATAソース
    ''' <summary>
    ''' These names double as ODBC DSNs: GF_DBOpen puts them straight after "DSN=" and compares
    ''' g_strDataSource against them.
    ''' </summary>
    Public Const CS_DATA_SOURCE_BACKACCESS As String = "DMC For BackAccess"     '接続DATAソース
    Public Const CS_DATA_SOURCE_SQLSERVER As String = "DMC For SQLServer"       '接続DATAソース

    'クエリタイムアウト定数
    Private Const SQL_TIMEOUT_COUNT As Integer = 1800

    ''' <summary>
    ''' Only counts instances; the connection is not opened here, so callers still have to call
    ''' GF_DBOpen.
    ''' </summary>
    Public Sub New()
        '例外時にログを記録するためグローバル変数に確保する
        g_intDBNewCount += 1
    End Sub

    'Interfaceでの定義
#Region "IDisposable Support"
    ''' <summary>
    ''' Releases only the connection. p_Transaction and p_cmd are cleared solely by their own
    ''' commit, rollback and end-procedure methods.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not (conn Is Nothing) Then
            conn.Close()
            conn.Dispose()
            conn = Nothing
        End If
    End Sub
#End Region

#Region "DataBase関連"
    '***************************************************************************
    ' サブルーチン名 ： GF_DBOpen
    '
    ' 機能          ： データベースのオープン
    '
    ' 引数          ： in_JudgeDataSourse  : データソース
    '               ： in_UID              : IDName
    '               ： in_PWD              : Pass
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    '
    ' 機能説明      ： ACCESSのオープン以外無し
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBOpen() As Boolean
        ' Counts failed attempts. Together with the check in the Catch, it gives at most three
        ' open attempts: the first plus two retries.
        Dim intRetryCount As Integer
        intRetryCount = 0

        ' The loop exists only so the Catch can retry with Continue Do. Every path that does not
        ' retry leaves through Exit Do or Exit Function.
        Do While True
            Try
                GF_DBOpen = False

                'ODBC接続
                If g_strDataSource = CS_DATA_SOURCE_ACCESS Then
                    ' Access uses the DSN alone. Any credentials come from the DSN settings, not
                    ' from this string.
                    conn = New OdbcConnection("DSN=" & CS_DATA_SOURCE_ACCESS)
                ElseIf g_strDataSource = CS_DATA_SOURCE_SQLSERVER Then
                    ' SQL Server credentials come from the globals gstrIDName and gstrPass and are
                    ' written into the connection string.
                    conn = New OdbcConnection("DSN=" & CS_DATA_SOURCE_SQLSERVER & ";UID=" & gstrIDName & ";PWD=" & gstrPass)
                Else
                    ' Any other data source name, including CS_DATA_SOURCE_BACKACCESS, returns
                    ' False with no connection created. This exit also skips the g_intOpenCount
                    ' increment below.
                    GF_DBOpen = False
                    Exit Function
                End If
                ' On failure, conn still holds the unopened object. The next retry builds a fresh
                ' OdbcConnection in its place.
                conn.Open()
                GF_DBOpen = True
            Catch ex As Exception
                ' With the count starting at 0, the values 0 and 1 retry and the third failure
                ' reports. For example, fail, fail, succeed returns True with no message shown.
                If intRetryCount < 2 Then
                    Err.Clear()
                    intRetryCount += 1
                    Continue Do
                Else
                    'ロギングForすると再帰的に呼び出されたり、オープンしてない可能性があるのでココで処理
                    GS_OkOnlyCriticalMSG("ODBC接続にて接続に失敗しました。" & vbNewLine _
                                          & "エラーNo: " & Err.Number & vbNewLine _
                                          & "内容: " & Err.Description)
                    Err.Clear()
                    GF_DBOpen = False
                End If
            End Try
            Exit Do
        Loop
        ' Reached after both success and final failure, so this counter records attempts that
        ' reached the connect stage, not successful opens.
        g_intOpenCount += 1
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GS_DBClose
    '
    ' 機能          ： データベースのクローズ
    '
    ' 機能説明      ： データベースの切断
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_DBClose()
        ' Closing when conn is already Nothing does nothing, so callers can close in a Finally
        ' even if the open step failed.
        Try
            If Not (conn Is Nothing) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
        Catch ex As Exception
            'ロギングForすると再帰的に呼び出されたり、オープンしてない可能性があるのでココで処理
            GS_OkOnlyCriticalMSG("データベースの切断に失敗しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
        End Try
        ' Incremented even when conn was already Nothing, so it counts close calls rather than
        ' real disconnects.
        g_intCloseCount += 1
    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GF_DBReader
    '
    ' 機能          ： データベース読み込み構文実行処理
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： SqlDataReader  : コマンドビヘイビア(指定しない場合 Default 若しくは NULL)
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBReader(ByVal in_strSQL As String, _
                                ByRef SqlDataReader As OdbcDataReader, _
                        Optional ByVal instance As CommandBehavior = CType(-1, CommandBehavior)) As Boolean

        Dim objCmd As OdbcCommand    'コマンドオブジェクト
        ' The command is bound to whatever conn holds now. GF_DBOpen must have succeeded first, or
        ' ExecuteReader fails and lands in the Catch.
        objCmd = New OdbcCommand(in_strSQL, conn)

        Try

            ' CType(-1, CommandBehavior) marks that no behavior was given. Access then gets
            ' SequentialAccess and SQL Server gets Default. For any other data source the -1 value
            ' is passed to ExecuteReader as is.
            If (g_strDataSource = CS_DATA_SOURCE_ACCESS) And (instance = -1) Then
                instance = CommandBehavior.SequentialAccess
            ElseIf (g_strDataSource = CS_DATA_SOURCE_SQLSERVER) And (instance = -1) Then
                instance = CommandBehavior.Default
            End If

            'トランザクション処理へSQL構文を流し込む
            GF_DBReader = False
            ' The timeout is in seconds, so 1800 allows 30 minutes per statement.
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            'SQL構文読み込み実行
            SqlDataReader = objCmd.ExecuteReader(instance)
            ' The reader is handed back through the ByRef argument and stays open. The caller owns
            ' it and must release it with GS_DRClose before running another command that needs the
            ' connection.
            GF_DBReader = True

        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL読み込み構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_DBReader = False
            Exit Function
        Finally
            ' Runs on success and after the Exit Function in the Catch alike. Only the command
            ' object is released here; the returned reader is not.
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        ' The function result was already assigned above, so this just returns True on the success
        ' path.
        Return GF_DBReader
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_DBExecute
    '
    ' 機能          ： ＳＱＬ構文の実行処理
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： blnCheck         :
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBExecute(ByVal in_strSQL As String, Optional ByVal blnCheck As Boolean = False) As Boolean

        Dim objCmd As OdbcCommand '    コマンドオブジェクト
        ' No transaction is attached. While GS_SetTransaction has one pending on this connection,
        ' ADO.NET rejects such a command, so use GF_TranDBExecute then.
        objCmd = New OdbcCommand(in_strSQL, conn)


        Try
            'トランザクション処理へSQL構文を流し込む
            GF_DBExecute = False
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            ' The affected row count is discarded; the overload below returns it.
            objCmd.ExecuteNonQuery()
            GF_DBExecute = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL実行構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_DBExecute = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        Return GF_DBExecute
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_DBExecute
    '
    ' 機能          ： ＳＱＬ構文の実行処理
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： out_intRecCnt    : 件数
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBExecute(ByVal in_strSQL As String, _
                                 ByRef out_intRecCnt As Integer) As Boolean

        Dim objCmd As OdbcCommand '    コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)


        Try
            'トランザクション処理へSQL構文を流し込む
            GF_DBExecute = False
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            ' ExecuteNonQuery returns the number of rows changed by UPDATE, INSERT or DELETE. For
            ' example, an UPDATE matching 3 rows sets out_intRecCnt to 3. On failure the ByRef
            ' value is left untouched.
            out_intRecCnt = objCmd.ExecuteNonQuery()
            GF_DBExecute = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL実行構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_DBExecute = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        Return GF_DBExecute
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GS_DRClose
    '
    ' 機能          ： データリーダークローズ処理
    '
    ' 引数          ： DBReader        : データリーダー
    '
    ' 機能説明      ： データリーダークローズ処理
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_DRClose(ByRef DBReader As OdbcDataReader)
        ' Setting the ByRef argument to Nothing clears the caller's variable too. Calling this
        ' twice, or from a Finally after an earlier close, is harmless.
        Try
            If Not (DBReader Is Nothing) Then
                DBReader.Close()
                DBReader = Nothing
            End If
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("データリーダクローズにてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
        End Try
    End Sub


    '***************************************************************************
    ' サブルーチン名 ： GF_ODBC_Pass_Setting
    '
    ' 機能          ： AccessのDB名取得
    '
    '
    ' 機能説明      ： ODBCにてAccessを使用する際にＤＢ名を取得する。
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_ODBC_Pass_Setting() As String
        ' Needs an open connection, because conn.DataSource and conn.Database are read from conn.
        Dim strDB As String = ""
        Dim DBSouce As String = ""
        '初期値はNULL
        GF_ODBC_Pass_Setting = ""

        ' For an ODBC connection DataSource is the driver-reported server or source name. Only the
        ' exact value "ACCESS" in any letter case triggers reading the database name.
        DBSouce = conn.DataSource.ToString

        '大文字で比較
        If StrConv(DBSouce, VbStrConv.Uppercase) = "ACCESS" Then

            'DB名取得
            strDB = conn.Database.ToString
        End If

        ' The check matches only ".mdb" or ".MDB". So "Sales" becomes "Sales.mdb", while
        ' "Sales.Mdb" becomes "Sales.Mdb.mdb". When the source is not Access, strDB is still empty
        ' and the result is just ".mdb".
        If strDB.Contains(".mdb") = False And strDB.Contains(".MDB") = False Then
            strDB = strDB & ".mdb"
        End If

        '戻り値に格納
        GF_ODBC_Pass_Setting = strDB
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_DBAdapter
    '
    ' 機能          ：
    '
    ' 引数          ：
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBAdapter(ByVal in_strSQL As String, _
                                 ByRef io_Table As DataTable) As Boolean

        Dim objCmd As OdbcCommand                                       'コマンドオブジェクト
        Dim DBOdbcAdapter As OdbcDataAdapter                            'アダプター
        objCmd = Nothing
        DBOdbcAdapter = Nothing

        Try
            GF_DBAdapter = False
            ' Both objects start as Nothing so the Finally can tell which ones were actually
            ' created before a failure.
            objCmd = New OdbcCommand(in_strSQL, conn)
            DBOdbcAdapter = New OdbcDataAdapter(objCmd)
            ' Fill builds the columns from the result set on first use and appends rows to
            ' io_Table. Passing a table that already holds data adds to it rather than replacing
            ' it.
            DBOdbcAdapter.Fill(io_Table)

            GF_DBAdapter = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("GF_DBAdapter にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            GF_DBAdapter = False
            Exit Function
        Finally
            ' Disposing the adapter and the command leaves conn open. The caller still closes it,
            ' as the grid, combo and list helpers do in their Finally.
            If Not (DBOdbcAdapter Is Nothing) Then
                DBOdbcAdapter.Dispose()
                DBOdbcAdapter = Nothing
            End If

            If Not (objCmd Is Nothing) Then
                objCmd.Dispose()
                objCmd = Nothing
            End If
        End Try

        Return GF_DBAdapter
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_GetMstID
    '
    ' 機能          ： マスタテーブルの最新ＩＤ番号取得
    '
    ' 引数          ： in_TableName     : 現在のＩＤを取得するテーブル名
    '
    ' 戻り値        ： 0    失敗
    '                -1    失敗
    '                > 1   成功
    '
    ' 機能説明      ： マスターテーブルの現在の分の最新ＩＤの取得 <OUT> 1.7
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_GetMstID(ByVal in_TableName As String, ByVal in_ShopID As Integer) As Integer
        ' Opens, uses and closes its own connection and transaction, so it must not be called
        ' while this instance already has an open connection it still needs. It returns the new
        ' counter value, or -1 on any failure.
        Dim blnRet As Boolean = False
        Dim DBReader As OdbcDataReader = Nothing
        Dim strSql As String             'SQL文字列
        Dim intSeq As Integer
        Dim intUpdateCount As Integer
        ' Stays -1 on every early exit. Only the Return inside the Try yields the counter.
        GF_GetMstID = -1

        ' A failed open returns -1 before the Try, so no close or rollback runs for this case.
        If GF_DBOpen() = False Then Exit Function

        Try
        ' Doubles single quotes so the name stays one SQL string literal. For example, Mst'A
        ' becomes 'Mst''A' in the statement.
        in_TableName = Replace(in_TableName, "'", "''")

        ' This lookup uses the same ShopID condition as the UPDATE and the MAX query below.
        strSql = "SELECT IDCount FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
        strSql &= " AND HanbaitenID = " & gintHanbaitenId
        ' The ShopID filter applies only in the "1.6" series. It uses in_ShopID only when both
        ' multi-base flags are True, and otherwise 1; the same rule is repeated in the UPDATE,
        ' INSERT and MAX queries.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSql = strSql & " AND ShopID = " & in_ShopID
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            Else
                strSql = strSql & " AND ShopID = " & 1
            End If
        End If

        ' This read runs before GS_SetTransaction, so its only purpose is to decide between UPDATE
        ' and INSERT. If it fails, Exit Function still passes through the Finally below.
        If GF_DBReader(strSql, DBReader, CommandBehavior.SingleRow) = False Then Exit Function

        If DBReader.Read() Then
            ' IIf evaluates both branches, and the "0" string is converted to Integer on
            ' assignment, so a NULL IDCount gives 0. Only whether a row was read matters below.
            intSeq = IIf(IsDBNull(DBReader("IDCount")) = False, DBReader("IDCount"), "0")
            blnRet = True
        End If
        ' The reader must be closed before the transaction starts on the same connection.
        GS_DRClose(DBReader)

            ' The transaction covers the write and the MAX read that follows it. If this call
            ' fails, p_Transaction stays Nothing and the later commands run without one.
            GS_SetTransaction()

            ' An existing row is incremented in place. For example, IDCount 41 becomes 42.
            If blnRet = True Then
                'Select成功＝レコード有り
                strSql = "UPDATE MstNumberManagement SET "
                strSql &= "IDCount = IDCount + 1 "
                strSql &= "WHERE TableName = '" & in_TableName & "'"
                strSql &= " AND HanbaitenID = " & gintHanbaitenId

                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & " AND ShopID = " & in_ShopID
                        Else
                            strSql = strSql & " AND ShopID = " & 1
                        End If
                    Else
                        strSql = strSql & " AND ShopID = " & 1
                    End If
                End If

            Else
                'Select失敗＝レコード無し
                strSql = "INSERT INTO MstNumberManagement "
                'ver1.63
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1," & in_ShopID & ")"
                        Else
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1,1)"
                        End If
                    Else
                        strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                        strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1,1)"
                    End If
                Else
                    strSql = strSql & "(HanbaitenID,TableName,IDCount) "
                    strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1)"
                End If
            End If

            ' Exit Try skips the read and commit. The Finally then rolls back and closes, and the
            ' function returns -1.
            If GF_TranDBExecute(strSql) = False Then Exit Try

            ' Reads the value just written, inside the same transaction. An UPDATE from 41 returns
            ' 42, and a new row returns 1.
            strSql = "SELECT MAX(IDCount) AS MAXCNT "
            strSql = strSql & " FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
            strSql = strSql & " AND HanbaitenID = " & gintHanbaitenId
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        strSql = strSql & " AND ShopID = " & in_ShopID
                    Else
                        strSql = strSql & " AND ShopID = " & 1
                    End If
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            End If

            ' Uses the transactional reader because a pending transaction forbids commands without
            ' one.
            If GF_TranDBReader(strSql, DBReader, CommandBehavior.SingleRow) = False Then Exit Try

            ' MAX returns a single row, so the loop body runs once. A NULL result becomes 0 the
            ' same way as above.
            While DBReader.Read()
                intUpdateCount = IIf(IsDBNull(DBReader("MAXCNT")) = False, DBReader("MAXCNT"), "0")
            End While
            GS_DRClose(DBReader)
            ' GS_TransactionCommit catches its own errors. A failed commit is only visible as
            ' p_Transaction still being set, which the next line tests.
            GS_TransactionCommit()
            ' After a failed commit the Finally rolls back, and the function returns -1 instead of
            ' the counter.
            If p_Transaction IsNot Nothing Then Exit Try

            ' The Finally still runs after this Return. By now the rollback is a no-op because the
            ' commit cleared p_Transaction, and the reader and connection are closed.
            Return intUpdateCount

        Catch ex As Exception
        Finally
            ' Runs on every exit from the Try, including the Return above. It undoes the write
            ' only when the transaction was not committed.
            GS_TransactionRollback()
            GS_DRClose(DBReader)
            GS_DBClose()
        End Try
    End Function
    '***************************************************************************
    ' サブルーチン名 ： GS_SetDataSource
    '
    ' 機能          ： データソースにデータをセット
    '
    ' 引数          ： in_strSQL        : ＳＱＬ構文
    '               ： io_DGV           : データグリッドビュー
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_SetDataSource(ByVal in_strSQL As String, _
                                ByRef io_DGV As DataGridView)

        ' The table is created before the Try, so the Finally can always clear the local
        ' reference.
        Dim DBTable As DataTable '  テーブルオブジェクト

        'オブジェクト生成
        DBTable = New DataTable

        Try

            'データベースのオープン
            If GF_DBOpen() = False Then Exit Sub

            'アダプター生成及び取得
            If GF_DBAdapter(in_strSQL, DBTable) = False Then Exit Sub

            ' The grid drops its previous binding before the new table is attached.
            io_DGV.DataSource = Nothing

            io_DGV.DataSource = DBTable

        Catch ex As Exception
            ' Unlike the other helpers, this Catch shows a plain MsgBox with number and
            ' description rather than the critical message.
            MsgBox(Err.Number & Err.Description)
        Finally
            ' Closes on every path, including the Exit Sub exits after a failed open or fill. The
            ' grid keeps the filled table because it remains bound; only the local reference is
            ' cleared.
            GS_DBClose()
            DBTable = Nothing
        End Try

    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GS_SetDataCombo
    '
    ' 機能          ： データソースにデータをセット
    '
    ' 引数          ： in_strSQL            : ＳＱＬ構文
    '               ： in_DisplayMember     : 表示メンバー
    '               ： in_ValueMember       : 値メンバー
    '               ： in_ValueMemberType   :
    '               ： io_Combo             : コンボ
    '               ： blnStartCell         : 最初の行を空白にするか TURE:する　FALSE:しない
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_SetDataCombo(ByVal in_strSQL As String, _
                               ByVal in_DisplayMember As String, _
                               ByVal in_ValueMember As String, _
                               ByVal in_ValueMemberType As Boolean, _
                               ByRef io_Combo As ObbeMex.SVCombo, _
                               Optional ByVal blnStartCell As Boolean = True)

        ' The blank row and binding follow the same open-fill-close pattern as GS_SetDataSource.
        ' The connection is closed once the table is filled, so the combo works from the in-memory
        ' table.
        Dim DBTable As DataTable '  テーブルオブジェクト
        Dim DBDataRow As DataRow 'データ行オブジェクト
        Dim ComboBox As ComboBox

        'オブジェクト生成
        DBTable = New DataTable

        Try
            'データベースのオープン
            If GF_DBOpen() = False Then Exit Sub

            'アダプター生成及び取得
            If GF_DBAdapter(in_strSQL, DBTable) = False Then Exit Sub

            ' Assumes at least two columns. They are made nullable so the blank row can be added.
            ' Fewer columns, or member names not in the result, end in the Catch with the
            ' combo unchanged.
            DBTable.Columns(0).AllowDBNull = True
            DBTable.Columns(1).AllowDBNull = True

            '行の作成
            DBDataRow = DBTable.NewRow

            'NULL挿入
            DBDataRow.Item(in_DisplayMember) = DBNull.Value
            ' Both member columns are set to DBNull in the new row. This only succeeds because the
            ' two columns were made nullable just above, which matters when the member names are
            ' those first two columns.
            DBDataRow.Item(in_ValueMember) = DBNull.Value


            ' With the default True the blank row becomes index 0, so the combo can show an empty
            ' first choice. With False the prepared row is never added to the table.
            If blnStartCell = True Then
                'ブランク行を追加
                DBTable.Rows.InsertAt(DBDataRow, 0)
            End If

            ' SVCombo is assigned to a ComboBox variable, so it is used through the standard
            ' ComboBox binding members.
            ComboBox = io_Combo

            '表示メンバーセット
            ComboBox.DisplayMember = in_DisplayMember
            '値メンバーセット
            ComboBox.ValueMember = in_ValueMember

            'データソースセット
            ComboBox.DataSource = DBTable

        Catch ex As Exception
            'ていうか、そもそもココにくんなよ！！
            GS_OkOnlyCriticalMSG("GS_SetDataCombo にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            ' Err.Clear resets the VB Err object after the message, so later Err.Number checks by
            ' callers do not see this error.
            Err.Clear()
        Finally
            ' The combo keeps the DataTable through its DataSource. Clearing the local variable
            ' does not unbind it.
            GS_DBClose()
            DBTable = Nothing
        End Try
    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GS_SetDataListBox
    '
    ' 機能          ： データソースにデータをセット
    '
    ' 引数          ： in_strSQL            : ＳＱＬ構文
    '               ： in_DisplayMember     : 表示メンバー
    '               ： in_ValueMember       : 値メンバー
    '               ： io_ListBox           : ListBox
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_SetDataListBox(ByVal in_strSQL As String, _
                                 ByVal in_DisplayMember As String, _
                                 ByVal in_ValueMember As String, _
                                 ByVal in_FirstRecInNull As Boolean, _
                                 ByRef io_Listbox As ListBox)

        ' Same flow as GS_SetDataCombo, except the blank first row is opt-in through
        ' in_FirstRecInNull rather than on by default.
        Dim DBTable As DataTable    '  テーブルオブジェクト
        Dim DBDataRow As DataRow    'データ行オブジェクト

        'オブジェクト生成
        DBTable = New DataTable

        Try
            'データベースのオープン
            If GF_DBOpen() = False Then Exit Sub

            'アダプター生成及び取得
            If GF_DBAdapter(in_strSQL, DBTable) = False Then Exit Sub

            ' Only in this branch are columns 0 and 1 made nullable. Without it the table is bound
            ' unchanged.
            If in_FirstRecInNull = True Then
                DBTable.Columns(0).AllowDBNull = True
                DBTable.Columns(1).AllowDBNull = True
                '行の作成
                DBDataRow = DBTable.NewRow
                'NULL挿入
                DBDataRow.Item(in_DisplayMember) = DBNull.Value
                ' Both members receive DBNull. Member names outside the first two columns fail
                ' here if their column does not allow nulls.
                DBDataRow.Item(in_ValueMember) = DBNull.Value
                'ブランク行を追加
                DBTable.Rows.InsertAt(DBDataRow, 0)
            End If

            '表示メンバーセット
            io_Listbox.DisplayMember = in_DisplayMember
            '値メンバーセット
            io_Listbox.ValueMember = in_ValueMember
            'データソースセット
            io_Listbox.DataSource = DBTable

        Catch ex As Exception
            GS_OkOnlyCriticalMSG("GS_SetDataListBox にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            Err.Clear()
        Finally
            ' Closed on every exit; exceptions are reported and the list box keeps its previous
            ' binding.
            GS_DBClose()
            DBTable = Nothing
        End Try
    End Sub


    '***************************************************************************
    ' サブルーチン名 ： GS_SetTransaction
    '
    ' 機能          ： 親クラスからのトランザクション設定処理
    '
    ' 機能説明      ： トランザクション設定処理
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_SetTransaction()
        ' Requires an open conn. Each call overwrites p_Transaction, so only the latest
        ' transaction is reachable by the commit, rollback and GF_Tran* methods.
        Try
            ' トランザクションの開始
            p_Transaction = conn.BeginTransaction(IsolationLevel.ReadCommitted)
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("トランザクション設定にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
        End Try
    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GS_TransactionCommit
    '
    ' 機能          ： トランザクションコミット処理
    '
    ' 機能説明      ： トランザクションコミット処理
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_TransactionCommit()
        ' Throws into the Catch if no transaction was started, because p_Transaction is Nothing
        ' then.
        Try
            ' トランザクションのコミット
            p_Transaction.Commit()
            ' Clearing the field only after a successful commit keeps it set on failure. Callers
            ' such as GF_GetMstID use that to detect the failure and roll back.
            p_Transaction.Dispose()
            p_Transaction = Nothing
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("トランザクションコミットにてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
        End Try
    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GS_TransactionRollback
    '
    ' 機能          ： トランザクションロールバック処理
    '
    ' 機能説明      ： トランザクションロールバック処理
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Sub GS_TransactionRollback()
        ' Does nothing when no transaction is pending, so it can be called unconditionally from a
        ' Finally after a commit.
        Try
            ' ロールバック
            If p_Transaction IsNot Nothing Then
                ' Errors here are shown but leave p_Transaction set, so a later rollback call
                ' tries again on the same object.
                p_Transaction.Rollback()
                p_Transaction.Dispose()
                p_Transaction = Nothing
            End If
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("トランザクションロールバックにてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
        End Try
    End Sub

    '***************************************************************************
    ' サブルーチン名 ： GF_TranDBReader
    '
    ' 機能          ： データベース読み込み構文実行処理(トランザクション処理)
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： SqlDataReader  : コマンドビヘイビア(指定しない場合 Default 若しくは NULL)
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranDBReader(ByVal in_strSQL As String, _
                                    ByRef SqlDataReader As OdbcDataReader, _
                            Optional ByVal instance As CommandBehavior = CType(-1, CommandBehavior), _
                            Optional ByVal blnCheck As Boolean = False) As Boolean

        ' Same as GF_DBReader, but the command joins the pending transaction. Use this version
        ' while GS_SetTransaction is in effect. blnCheck does not change the behavior of this
        ' body.
        Dim objCmd As OdbcCommand    'コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)
        Try

            ' The same -1 default resolution as in GF_DBReader: SequentialAccess for Access and
            ' Default for SQL Server.
            If (g_strDataSource = CS_DATA_SOURCE_ACCESS) And (instance = -1) Then
                instance = CommandBehavior.SequentialAccess
            ElseIf (g_strDataSource = CS_DATA_SOURCE_SQLSERVER) And (instance = -1) Then
                instance = CommandBehavior.Default
            End If


            'トランザクション処理へSQL構文を流し込む
            GF_TranDBReader = False
            ' When no transaction is pending, p_Transaction is Nothing and the command simply runs
            ' without one.
            objCmd.Transaction = p_Transaction
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            'SQL構文読み込み実行
            SqlDataReader = objCmd.ExecuteReader(instance)
            GF_TranDBReader = True

        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL読み込み構文にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            GF_TranDBReader = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        Return GF_TranDBReader

    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_TranDBExecute
    '
    ' 機能          ： ＳＱＬ構文の実行処理(トランザクション)
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： blnCheck         :
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranDBExecute(ByVal in_strSQL As String, _
                                     Optional ByVal blnCheck As Boolean = False) As Boolean

        Dim objCmd As OdbcCommand '    コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)

        Try
            'トランザクション処理へSQL構文を流し込む
            GF_TranDBExecute = False
            ' Attaches the pending transaction, so the statement is committed or rolled back
            ' together with the other GF_Tran* work.
            objCmd.Transaction = p_Transaction
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            objCmd.ExecuteNonQuery()
            GF_TranDBExecute = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL実行構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_TranDBExecute = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        Return GF_TranDBExecute

    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_TranDBExecute
    '
    ' 機能          ： ＳＱＬ構文の実行処理(トランザクション)
    '
    ' 引数          ： ByVal in_strSQL        : SQL構文
    '               ： ByRef out_intRecCnt    : 件数
    '                 ByVal blnCheck         :
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranDBExecute(ByVal in_strSQL As String, _
                                     ByRef out_intRecCnt As Integer, _
                                     Optional ByVal blnCheck As Boolean = False) As Boolean

        Dim objCmd As OdbcCommand '    コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)


        Try
            'トランザクション処理へSQL構文を流し込む
            GF_TranDBExecute = False
            objCmd.Transaction = p_Transaction
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT

            ' The same row count as the non-transactional overload, but the change stays
            ' uncommitted until GS_TransactionCommit.
            out_intRecCnt = objCmd.ExecuteNonQuery()
            GF_TranDBExecute = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL実行構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_TranDBExecute = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        Return GF_TranDBExecute

    End Function


    '***************************************************************************
    ' サブルーチン名 ： GF_TranGetMstID
    '
    ' 機能          ： マスタテーブルの最新ＩＤ番号取得
    '
    ' 引数          ： ByVal in_TableName     : マスタ名称
    '                 ByVal in_clsDB          : データベースクラス(トランザクション対応)
    '
    ' 戻り値        ： 0    失敗
    '                -1    失敗
    '                > 1   成功
    '
    ' 機能説明      ： マスターテーブルの最新ＩＤの取得 <OUT> 1.7
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranGetMstID(ByVal in_TableName As String, _
                                    ByVal in_clsDB As clsDB, _
                                    ByVal in_ShopID As Integer) As Integer

        ' Transactional twin of GF_GetMstID. Every command goes through in_clsDB, so the caller
        ' must have opened that instance and started its transaction. This method never commits,
        ' rolls back or closes the connection.
        Dim blnRet As Boolean = False
        Dim intSeq As Integer
        Dim DBReader As OdbcDataReader = Nothing
        Dim strSql As String             'SQL文字列
        Dim intUpdateCount As Integer

        ' Returned unchanged by every exit except the assignment at the end of the Try.
        GF_TranGetMstID = -1

        ' Quote doubling for the table-name literal, as in GF_GetMstID.
        in_TableName = Replace(in_TableName, "'", "''")

        strSql = "SELECT IDCount FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
        strSql &= " AND HanbaitenID = " & gintHanbaitenId
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSql = strSql & " AND ShopID = " & in_ShopID
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            Else
                strSql = strSql & " AND ShopID = " & 1
            End If
        End If

        ' The existence check already runs inside the caller's transaction, so the
        ' UPDATE-or-INSERT decision and the write share one transaction.
        If in_clsDB.GF_TranDBReader(strSql, DBReader, CommandBehavior.SingleRow) = False Then Exit Function

        If DBReader.Read() Then
            intSeq = IIf(IsDBNull(DBReader("IDCount")) = False, DBReader("IDCount"), "0")
            blnRet = True
        End If
        in_clsDB.GS_DRClose(DBReader)

        ' This Try, unlike GF_GetMstID, shows its own message for unexpected exceptions. It leaves
        ' transaction handling to the caller.
        Try
            If blnRet = True Then
                'Select成功＝レコード有り
                strSql = "UPDATE MstNumberManagement SET "
                strSql &= "IDCount = IDCount + 1 "
                strSql &= "WHERE TableName = '" & in_TableName & "'"
                strSql &= " AND HanbaitenID = " & gintHanbaitenId
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & " AND ShopID = " & in_ShopID
                        Else
                            strSql = strSql & " AND ShopID = " & 1
                        End If
                    Else
                        strSql = strSql & " AND ShopID = " & 1
                    End If
                End If
            Else
                'Select失敗＝レコード無し
                strSql = "INSERT INTO MstNumberManagement "
                'ver1.63
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1," & in_ShopID & ")"
                        Else
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1,1)"
                        End If
                    Else
                        strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                        strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1,1)"
                    End If
                Else
                    strSql = strSql & "(HanbaitenID,TableName,IDCount) "
                    strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "',1)"
                End If
            End If

            ' Exit Try leaves the result at -1 and skips the MAX read. The failed statement is
            ' already reported by GF_TranDBExecute.
            If in_clsDB.GF_TranDBExecute(strSql) = False Then Exit Try

            strSql = "SELECT MAX(IDCount) AS MAXCNT "
            strSql = strSql & " FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
            strSql = strSql & " AND HanbaitenID = " & gintHanbaitenId
            '<ver1.63>

            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        strSql = strSql & " AND ShopID = " & in_ShopID
                    Else
                        strSql = strSql & " AND ShopID = " & 1
                    End If
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            End If

            ' MAX inside the caller's transaction sees the uncommitted increment. For example, a
            ' stored 9 returns 10.
            If in_clsDB.GF_TranDBReader(strSql, DBReader, CommandBehavior.SingleRow) = False Then Exit Try

            While DBReader.Read()
                intUpdateCount = IIf(IsDBNull(DBReader("MAXCNT")) = False, DBReader("MAXCNT"), "0")
            End While
            in_clsDB.GS_DRClose(DBReader)
            ' The caller gets the new counter value. It becomes permanent only when the caller
            ' commits in_clsDB's transaction.
            GF_TranGetMstID = intUpdateCount

        Catch ex As Exception
            GS_OkOnlyCriticalMSG("GF_TranGetMstID にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            Err.Clear()
        Finally
            ' The reader may still be open if an exception came between the read and the close.
            ' GS_DRClose ignores Nothing, so a second close is harmless.
            in_clsDB.GS_DRClose(DBReader)
        End Try
    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_TranGetMstID_NowID
    '
    ' 機能          ： マスタテーブルの現在のＩＤ番号取得
    '
    ' 引数          ： ByVal in_TableName     : マスタ名称
    '                 ByVal in_clsDB          : データベースクラス(トランザクション対応)
    '
    ' 戻り値        ： 0    失敗
    '                > 1   成功
    '
    ' 機能説明      ： マスターテーブルの現在の分の最新ＩＤの取得 +1
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranGetMstID_NowID(ByVal in_TableName As String, _
                                          ByVal in_clsDB As clsDB, _
                                          ByVal in_ShopID As Integer) As Integer

        ' Reads the next number without writing it. The counter row is left unchanged, and nothing
        ' is inserted when the row is missing.
        Dim blnRet As Boolean = False
        Dim DBReader As OdbcDataReader = Nothing
        Dim strSql As String             'SQL文字列
        Dim intUpdateCount As Integer

        ' Only a failed reader call leaves -1. A missing row still yields 1 below.
        GF_TranGetMstID_NowID = -1

        in_TableName = Replace(in_TableName, "'", "''")

        strSql = "SELECT IDCount FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
        strSql &= " AND HanbaitenID = " & gintHanbaitenId
        '<ver1.63>
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSql = strSql & " AND ShopID = " & in_ShopID
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            Else
                strSql = strSql & " AND ShopID = " & 1
            End If
        End If

        ' The fourth argument only sets blnCheck. The SQL still runs in in_clsDB's transaction.
        If in_clsDB.GF_TranDBReader(strSql, DBReader, CommandBehavior.SingleRow, True) = False Then Exit Function

        If DBReader.Read() = True Then
            ' Adds 1 to the stored value. For example, IDCount 41 returns 42, and a NULL IDCount
            ' becomes 0 + 1 = 1.
            intUpdateCount = CInt(IIf(IsDBNull(DBReader("IDCount")) = False, DBReader("IDCount"), "0")) + 1
        Else
            intUpdateCount = 1
        End If

        in_clsDB.GS_DRClose(DBReader)

        ' Repeated calls return the same number until something updates IDCount, for example
        ' GF_TranGetMstID_Save.
        Return intUpdateCount

    End Function

    '***************************************************************************
    ' サブルーチン名 ： GF_TranGetMstID_Save
    '
    ' 機能          ： マスタテーブルの最新ＩＤ番号更新
    '
    ' 引数          ： in_TableName     : 更新するマスタテーブル名
    '               :  in_clsDB         : データベースクラス(トランザクション対応)
    '               :  intMstID         :
    '
    ' 戻り値        ： 0    失敗
    '                -1    失敗
    '                > 1   成功
    '
    ' 機能説明      ： マスターテーブルの指定した値にて更新をする
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranGetMstID_Save(ByVal in_TableName As String, _
                                         ByVal in_clsDB As clsDB, _
                                         ByVal intMstID As Integer, _
                                         ByVal in_ShopID As Integer) As Integer
        ' Sets the counter to intMstID exactly rather than incrementing it. It runs inside
        ' in_clsDB's transaction and never commits.
        Dim blnRet As Boolean = False
        Dim DBReader As OdbcDataReader = Nothing
        Dim strSql As String     ''ＳＱＬ文
        Dim intSeq As Integer

        ' The function result is initialized here and not assigned again in this body.
        GF_TranGetMstID_Save = -1

        in_TableName = Replace(in_TableName, "'", "''")

        strSql = "SELECT IDCount FROM MstNumberManagement WHERE TableName = '" & in_TableName & "'"
        strSql &= " AND HanbaitenID = " & gintHanbaitenId
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSql = strSql & " AND ShopID = " & in_ShopID
                Else
                    strSql = strSql & " AND ShopID = " & 1
                End If
            Else
                strSql = strSql & " AND ShopID = " & 1
            End If
        End If

        ' Used only to decide between UPDATE and INSERT for the counter row.
        If in_clsDB.GF_TranDBReader(strSql, DBReader, CommandBehavior.SingleRow, True) = False Then Exit Function

        If DBReader.Read() Then
            intSeq = IIf(IsDBNull(DBReader("IDCount")) = False, DBReader("IDCount"), "0")
            blnRet = True
        End If
        in_clsDB.GS_DRClose(DBReader)

        Try
            If blnRet = True Then
                'Select成功＝レコード有り
                strSql = "UPDATE MstNumberManagement SET "
                ' Writes the given value as is. For example, intMstID 42 makes IDCount 42 whatever
                ' it held before, including a lower number.
                strSql = strSql & "IDCount = " & intMstID & " "
                strSql = strSql & "WHERE TableName = '" & in_TableName & "'"
                strSql = strSql & " AND HanbaitenID = " & gintHanbaitenId
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & " AND ShopID = " & in_ShopID
                        Else
                            strSql = strSql & " AND ShopID = " & 1
                        End If
                    Else
                        strSql = strSql & " AND ShopID = " & 1
                    End If
                End If
            Else
                'Select失敗＝レコード無し
                strSql = "INSERT INTO MstNumberManagement "

                'ver1.63
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "'," & intMstID & "," & in_ShopID & ")"
                        Else
                            strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                            strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "'," & intMstID & ",1)"
                        End If
                    Else
                        strSql = strSql & "(HanbaitenID,TableName,IDCount,ShopID) "
                        strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "'," & intMstID & ",1)"
                    End If
                Else
                    strSql = strSql & "(HanbaitenID,TableName,IDCount) "
                    strSql = strSql & "VALUES (" & gintHanbaitenId & ",'" & in_TableName & "'," & intMstID & ")"
                End If
            End If

            ' The second argument sets blnCheck. A failure has already been reported by
            ' GF_TranDBExecute, and Exit Try leaves the transaction to the caller.
            If in_clsDB.GF_TranDBExecute(strSql, True) = False Then Exit Try

            in_clsDB.GS_DRClose(DBReader)

        Catch ex As Exception
            GS_OkOnlyCriticalMSG("GF_TranGetMstID_Save にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            Err.Clear()
        Finally
            ' The reader was closed right after the existence check, so this close only matters if
            ' an exception interrupted that step.
            in_clsDB.GS_DRClose(DBReader)
        End Try
    End Function


    '***************************************************************************
    ' サブルーチン名 ： GF_TranDBReaderChk
    '
    ' 機能          ： データベース読み込み構文実行処理(トランザクション処理)
    '
    ' 引数          ： in_strSQL        : SQL構文
    '               ： SqlDataReader  : コマンドビヘイビア(指定しない場合 Default 若しくは NULL)
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ： チェック用データリーダー機能
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_TranDBReaderChk(ByVal in_strSQL As String, _
                        ByRef SqlDataReader As OdbcDataReader, _
                        Optional ByVal instance As CommandBehavior = CommandBehavior.SequentialAccess) As Boolean

        ' A quiet variant of GF_TranDBReader. It defaults to SequentialAccess for every data
        ' source and reports no errors.
        Dim objCmd As OdbcCommand    'コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)
        ' The command joins p_Transaction, so this can run while a transaction is pending.
        Try
            'トランザクション処理へSQL構文を流し込む
            GF_TranDBReaderChk = False
            objCmd.Transaction = p_Transaction
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT
            'SQL構文読み込み実行
            SqlDataReader = objCmd.ExecuteReader(instance)
            GF_TranDBReaderChk = True
        Catch ex As Exception
            ' No message is shown. A failing query only comes back as False, and the VB Err object
            ' is cleared.
            Err.Clear()
            GF_TranDBReaderChk = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try
        Return GF_TranDBReaderChk
    End Function


#End Region

#Region "拡張ストアド対応"

    ''' <summary>
    ''' Reads conn directly, so it is only usable while a connection object exists.
    ''' </summary>
    ReadOnly Property DBName() As String
        Get
            Return conn.Database
        End Get
    End Property

    ''' <summary>
    ''' Starts building a procedure call outside any transaction. Follow it with the parameter
    ''' setters, GS_RunStoredProcedure, GF_GetParameters and finally GS_EndStoredProcedure.
    ''' </summary>
    Public Sub GS_StartStoredProcedure(ByVal strStoerdName As String)

        'コマンドオブジェクトの生成
        p_cmd = New OdbcCommand()

        'パラメーターの追加
        p_cmd.Connection = conn
        p_cmd.CommandText = strStoerdName
        p_cmd.CommandType = CommandType.StoredProcedure
        p_cmd.CommandTimeout = SQL_TIMEOUT_COUNT
    End Sub

    ''' <summary>
    ''' Same as GS_StartStoredProcedure, but the command joins the pending transaction. Use it when
    ''' GS_SetTransaction is active on this connection.
    ''' </summary>
    Public Sub GS_StartTranStoredProcedure(ByVal strStoerdName As String)
        'コマンドオブジェクトの生成
        p_cmd = New OdbcCommand()

        'パラメーターの追加
        p_cmd.Connection = conn
        ' Read when the command is built, so GS_SetTransaction must be called before this method,
        ' not after it.
        p_cmd.Transaction = p_Transaction
        p_cmd.CommandText = strStoerdName
        p_cmd.CommandType = CommandType.StoredProcedure
        p_cmd.CommandTimeout = SQL_TIMEOUT_COUNT
    End Sub

    ''' <summary>
    ''' Parameters have to be added in the order the procedure declares them, because the ODBC
    ''' provider binds them by position rather than by name.
    ''' </summary>
    Public Sub GS_SetParameters(ByVal strParameterName As String, ByVal intValue As Integer)
        Dim prmParameter As New OdbcParameter '(パラメーターオブジェクト)

        '各プロパティに値をセット
        prmParameter.ParameterName = strParameterName
        prmParameter.OdbcType = OdbcType.Int
        prmParameter.Direction = ParameterDirection.Input
        prmParameter.Value = intValue

        ' Needs a prior GS_Start*StoredProcedure call, because p_cmd is Nothing until then.
        p_cmd.Parameters.Add(prmParameter)
    End Sub

    ''' <summary>
    ''' Size sets the declared VarChar length of the input parameter.
    ''' </summary>
    Public Sub GS_SetParameters(ByVal strParameterName As String, ByVal strValue As String, ByVal intSize As Integer)
        Dim prmParameter As New OdbcParameter '(パラメーターオブジェクト)

        '各プロパティに値をセット
        prmParameter.ParameterName = strParameterName
        prmParameter.OdbcType = OdbcType.VarChar
        ' intSize should cover the longest value the procedure expects for this argument.
        prmParameter.Size = intSize
        prmParameter.Direction = ParameterDirection.Input
        prmParameter.Value = strValue

        p_cmd.Parameters.Add(prmParameter)
    End Sub

    ''' <summary>
    ''' An integer output parameter. Its value becomes readable through GF_GetParameters after
    ''' GS_RunStoredProcedure.
    ''' </summary>
    Public Sub GS_SetOutParameters(ByVal strParameterName As String)
        Dim prmParameter As New OdbcParameter '(パラメーターオブジェクト)

        '各プロパティに値をセット
        prmParameter.ParameterName = strParameterName
        prmParameter.OdbcType = OdbcType.Int
        ' Size 4 is the byte width of an ODBC Int.
        prmParameter.Size = 4
        prmParameter.Direction = ParameterDirection.Output

        p_cmd.Parameters.Add(prmParameter)
    End Sub

    ''' <summary>
    ''' Output parameters of VarChar type need an explicit Size, because the provider uses it to
    ''' size the buffer for the returned text.
    ''' </summary>
    Public Sub GS_SetOutParameters(ByVal strParameterName As String, ByVal intSize As Integer)
        Dim prmParameter As New OdbcParameter '(パラメーターオブジェクト)

        '各プロパティに値をセット
        prmParameter.ParameterName = strParameterName
        prmParameter.OdbcType = OdbcType.VarChar
        prmParameter.Size = intSize
        prmParameter.Direction = ParameterDirection.Output

        p_cmd.Parameters.Add(prmParameter)
    End Sub

    ''' <summary>
    ''' Looks the parameter up by the name given when it was added, so the name must match exactly.
    ''' Call it after GS_RunStoredProcedure and before GS_EndStoredProcedure disposes p_cmd.
    ''' </summary>
    Public Function GF_GetParameters(ByVal strParameterName As String) As Object

        Return GS_NullToIIf(p_cmd.Parameters(strParameterName).Value, Nothing)

    End Function

    ''' <summary>
    ''' Output parameter values are filled in by ExecuteNonQuery. Reading them before this runs
    ''' gives nothing useful.
    ''' </summary>
    Public Sub GS_RunStoredProcedure()
        Try

            p_cmd.ExecuteNonQuery()
            '例外生成
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("ストアド実行にてエラーが発生しました。" & vbNewLine _
                                                     & "エラーNo: " & Err.Number & vbNewLine _
                                                     & "内容: " & Err.Description)
            ' Callers receive the inner exception, or ex itself when there is none, after the
            ' message has been shown.
            If ex.InnerException Is Nothing Then Throw
            Throw ex.InnerException
        End Try
    End Sub

    ''' <summary>
    ''' After this, p_cmd is Nothing. Calling GF_GetParameters or GS_RunStoredProcedure now fails
    ''' until a new start call.
    ''' </summary>
    Public Sub GS_EndStoredProcedure()
        ' コマンドオブジェクトの破棄
        p_cmd.Dispose()
        p_cmd = Nothing
    End Sub

#End Region

#Region "DB障害に向けて"

    '***************************************************************************
    ' サブルーチン名 ： GF_DBOpen(オーバーロード)
    '
    ' 機能          ： データベースのオープン
    '
    ' 引数          ： in_JudgeDataSourse  : データソース
    '               ： in_UID              : IDName
    '               ： in_PWD              : Pass
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    '
    ' 機能説明      ： ACCESSのオープン以外無し
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBOpen(ByVal in_JudgeDataSourse As String, _
                              ByVal in_UID As String, _
                              ByVal in_PWD As String) As Boolean
        ' Same retry rules as the parameterless GF_DBOpen: up to three attempts in total. The data
        ' source and credentials come from the arguments instead of the globals.
        Dim intRetryCount As Integer
        intRetryCount = 0

        Do While True
            Try
                GF_DBOpen = False

                'ODBC接続
                If in_JudgeDataSourse = CS_DATA_SOURCE_ACCESS Then
                    conn = New OdbcConnection("DSN=" & CS_DATA_SOURCE_ACCESS)
                ElseIf in_JudgeDataSourse = CS_DATA_SOURCE_SQLSERVER Then
                    ' in_UID and in_PWD go into the connection string as given. For Access they
                    ' are ignored.
                    conn = New OdbcConnection("DSN=" & CS_DATA_SOURCE_SQLSERVER & ";UID=" & in_UID & ";PWD=" & in_PWD)
                Else
                    GF_DBOpen = False
                    Exit Function
                End If
                conn.Open()
                GF_DBOpen = True
            Catch ex As Exception
                If intRetryCount < 2 Then
                    Err.Clear()
                    intRetryCount += 1
                    Continue Do
                Else
                    'ロギングForすると再帰的に呼び出されたり、オープンしてない可能性があるのでココで処理
                    GS_OkOnlyCriticalMSG("ODBC接続にて接続に失敗しました。" & vbNewLine _
                                          & "エラーNo: " & Err.Number & vbNewLine _
                                          & "内容: " & Err.Description)
                    Err.Clear()
                    GF_DBOpen = False
                End If
            End Try
            Exit Do
        Loop
        ' As in the other overload, reached on success and after the final failure, but not after
        ' an unknown data source name.
        g_intOpenCount += 1
    End Function


    '***************************************************************************
    ' サブルーチン名 ： GF_DBCheckExecute
    '
    ' 機能          ： ＳＱＬ構文の実行処理
    '
    ' 引数          ： in_strSQL        : SQL構文
    '
    ' 戻り値        ： True  成功
    '                False 失敗
    '
    ' 機能説明      ：
    '
    ' 備考          ： なし
    '*************************************************************************/
    Public Function GF_DBCheckExecute(ByVal in_strSQL As String) As Boolean

        ' Runs without a transaction and without any message, so a failing statement only shows up
        ' as False.
        Dim objCmd As OdbcCommand '    コマンドオブジェクト
        objCmd = New OdbcCommand(in_strSQL, conn)

        ' Set before the Try, so the Exit Function in the Catch returns False.
        GF_DBCheckExecute = False

        Try
            objCmd.CommandTimeout = SQL_TIMEOUT_COUNT
            objCmd.ExecuteNonQuery()
        Catch ex As Exception
            Err.Clear()
            GF_DBCheckExecute = False
            Exit Function
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try
        ' Reached only when ExecuteNonQuery did not throw. The affected row count is not returned.
        GF_DBCheckExecute = True
    End Function
#End Region

End Class
