''' <summary>
''' Stages, saves and reads back the change history of a client's delivery contracts, plus a
''' separate history of one-off spot deliveries. Callers record a before snapshot with
''' GS_BeforeContractLog and an after snapshot with GS_AfterContractLog under the same returned
''' handle. GS_ContractRirekiSave then writes each pair as one TblContractRireki row, before values
''' in the P-prefixed columns and after values in the plain ones, inside the caller's open
''' transaction. GS_ContractRirekiView and GS_ContractSpotLogView load history into display arrays
''' that share one cursor, p_intViewInx. GS_GetContractDailyData loads each contract's rows in
''' RirekiID order, and the GF_GetRireki* lookups replay those rows to find what applied on a given
''' day for the contract chosen with GS_SetRirekiInx.
''' </summary>
Public Class clsDaityoContractRireki

    ''' <summary>
    ''' Only the counters and the item-change flag are reset here; the arrays stay Nothing until the
    ''' first ReDim Preserve grows them, which VB permits on a Nothing array.
    ''' </summary>
    Public Sub New()

        p_blnChangeItemFlg = False
        p_intDataCnt = CON_DAITYOU_ROCKZERO
        p_intSDataCnt = CON_DAITYOU_ROCKZERO
        p_intDelDataCnt = CON_DAITYOU_ROCKZERO
        p_intViewCnt = CON_DAITYOU_ROCKZERO
        p_intViewInx = CON_DAITYOU_ROCKZERO

        p_intViewSpotCnt = CON_DAITYOU_ROCKZERO

        p_intDelSpotCnt = CON_DAITYOU_ROCKZERO

    End Sub

    ''' <summary>
    ''' The values match what Weekday returns with FirstDayOfWeek.Sunday (Sunday 1 through Saturday
    ''' 7), so GF_GetRirekiItemCnt can compare a date's weekday straight against these members to
    ''' pick the per-day count.
    ''' </summary>
    Private Enum week As Integer
        Sun = 1
        Mon = 2
        Tue = 3
        Wed = 4
        Thu = 5
        Fri = 6
        Sat = 7
    End Enum

    ''' <summary>
    ''' AddNewFlg values stored with each history row. GS_ContractRirekiView lists only rows whose
    ''' flag is at most LOGDATA_DELDATA, so rows saved as LOGDATA_NOTDATA or LOGDATA_CHGDATA are
    ''' stored but never shown, and GS_ContractRireki rewrites rows to LOGDATA_DELDATA when it
    ''' re-marks them.
    ''' </summary>
    Private Const LOGDATA_ADDNEW As Integer = 0
    Private Const LOGDATA_UPDATE As Integer = 1
    Private Const LOGDATA_DELDATA As Integer = 2
    Private Const LOGDATA_NOTDATA As Integer = 3
    Private Const LOGDATA_CHGDATA As Integer = 4
    ''' <summary>
    ''' Serves as zero everywhere: the reset value of counters and indexes, the first loop index,
    ''' and the default that GS_NullToIIf puts in place of a null column.
    ''' </summary>
    Private Const CON_DAITYOU_ROCKZERO As Integer = 0

    ''' <summary>
    ''' One staged history snapshot. p_usrContractRireki holds the before state and
    ''' p_usrContractUpdate the after state at the same index; the same type also holds staged spot
    ''' rows and rows read back in GS_ContractRirekiView.
    ''' </summary>
    Private Structure usrContractRireki

        Dim intRirekiID As Integer                                                  'RirekiID
        ''' <summary>
        ''' Offset added at insert time to the next free RirekiID of the contract;
        ''' PS_SetContractRirekiID fills it just before saving so several staged rows for one
        ''' contract get different IDs.
        ''' </summary>
        Dim intContractRirekiID As Integer                                          'ContractRirekiID
        Dim intClientID As Integer                                                  '顧客ID
        Dim intContractID As Integer                                                '契約ID
        Dim dteChangeTime As Date                                                   '変更時間
        Dim decPrice As Decimal                                                     '単価
        Dim strSyohinName As String                                                 '商品名
        ''' <summary>
        ''' Links a staged row to a contract in clsDaityoContract; GS_SetContractID, PF_GetRirekiInx
        ''' and GS_AddSpotLogData all match on this value.
        ''' </summary>
        Dim intRenkeiID As Integer                                                  '連携ID
        Dim intAddNewFlg As Integer                                                 '0:新規 1:更新(切替分、修正分)
        Dim strSyohinNameR As String                                                '以前の商品名
        Dim intSyohinID As Integer                                                  '商品ID
        Dim intRecordID As Integer                                                  'レコードID
        Dim strSyohinCD As String                                                   '商品コード
        Dim intSyohinEdaID As Integer                                               '商品枝ID
        Dim strSyohinEdaCD As String                                                '商品枝コード
        Dim intDeliCourseKBN As Integer                                             '配送コース区分
        Dim strSpotFlg As String                                                    'スポットフラグ
        Dim intEmpID As Integer                                                     '社員ID
        Dim intMon As Integer                                                       '月曜日
        Dim intTue As Integer                                                       '火曜日
        Dim intWed As Integer                                                       '水曜日
        Dim intThu As Integer                                                       '木曜日
        Dim intFri As Integer                                                       '金曜日
        Dim intSat As Integer                                                       '土曜日
        Dim intSun As Integer                                                       '日曜日
        Dim strPattern As String                                                    'パターン
        Dim strPatternData As String                                                'パターンデータ
        Dim dteStartYMD As Date                                                     '開始日
        Dim dteEndYMD As Date                                                       '終了日
        Dim dteRestStartYMD As Date                                                 '休配開始日
        Dim dteRestEndYMD As Date                                                   '休配終了日
        Dim intActionID As Integer
        Dim intHolidayType As Integer                                               '休配タイプ
        Dim dteSpotYMD As Date                                                      'スポットYMD
        Dim intItemCnt As Integer                                                   '個数

    End Structure
    ''' <summary>
    ''' One display line. The change-history view fills only the name, time and detail text; the
    ''' spot view fills the remaining fields as well.
    ''' </summary>
    Private Structure usrViewRireki
        Dim intContractID As Integer                                                '契約ID
        Dim strDateTime As String                                                   '変更時間
        Dim strSyohinName As String                                                 '変更商品
        Dim strDetail As String                                                     '変更内容     
        Dim strSyohinCD As String
        Dim strSyohinEdaCD As String
        Dim intPrice As Integer
        Dim dteSpotYMD As Date
        Dim intItemCnt As Integer
    End Structure

    ''' <summary>
    ''' One contract and its history rows in RirekiID order, as loaded by PS_GetSelectDayDate for
    ''' the day-based lookups.
    ''' </summary>
    Private Structure usrDailyContract
        Dim intContractID As Integer
        Dim tblRirekiInfo() As tblContractRireki


    End Structure
    ''' <summary>
    ''' A history row for the day lookups. Each P-prefixed field is the value before the change and
    ''' its unprefixed twin the value after; dates are YYYYMMDD integers, so numeric comparison
    ''' orders them by date.
    ''' </summary>
    Private Structure tblContractRireki
        Dim intAddNewFlg As Integer
        Dim intActionID As Integer
        Dim intRirekiID As Integer
        Dim intPPrice As Integer
        Dim intPrice As Integer
        Dim intPMon As Integer
        Dim intPTue As Integer
        Dim intPWed As Integer
        Dim intPThu As Integer
        Dim intPFri As Integer
        Dim intPSat As Integer
        Dim intPSun As Integer
        Dim intMon As Integer
        Dim intTue As Integer
        Dim intWed As Integer
        Dim intThu As Integer
        Dim intFri As Integer
        Dim intSat As Integer
        Dim intSun As Integer
        Dim intPDeliveryTypeID As Integer
        Dim strPDeliveryTypeData As String
        Dim intDeliveryTypeID As Integer
        Dim strDeliveryTypeData As String
        Dim intPHolidayDeliveryTypeID As Integer
        Dim intHolidayDeliveryTypeID As Integer
        Dim intDeliveryStopStartYMD As Integer
        Dim intDeliveryStopEndYMD As Integer
        Dim intPDeliveryEndYMD As Integer                               '前回配達終了日
        Dim intDeliveryEndYMD As Integer
        Dim intPDeliveryStartYMD As Integer                             '前回配達開始日
        Dim intDeliveryStartYMD As Integer                              '配達開始日
        ''' <summary>
        ''' Declared Object and filled straight from GS_NullToIIf, so every comparison against it in
        ''' the lookups is resolved at run time rather than as plain Integer comparison.
        ''' </summary>
        Dim intPDeliveryStopEndYMD As Object
    End Structure

    ''' <summary>
    ''' While True, GS_BeforeContractLog and GS_AfterContractLog skip add-item actions entirely and
    ''' stamp every other action LOGDATA_NOTDATA instead of LOGDATA_UPDATE.
    ''' </summary>
    Private p_blnChangeItemFlg As Boolean
    ''' <summary>
    ''' Number of staged pairs; p_usrContractRireki and p_usrContractUpdate are grown, shifted and
    ''' shrunk together so index i in one always pairs with index i in the other.
    ''' </summary>
    Private p_intDataCnt As Integer

    ''' <summary>
    ''' Number of staged spot rows in p_usrContractSpotLog.
    ''' </summary>
    Private p_intSDataCnt As Integer

    Private p_usrContractRireki() As usrContractRireki                              'コンストラクタテーブル
    Private p_usrContractUpdate() As usrContractRireki                              'コンストラクタ更新用
    Private p_usrContractSpotLog() As usrContractRireki

    ''' <summary>
    ''' Contract IDs whose whole history is deleted on save, one DELETE statement per entry;
    ''' p_intDelDataCnt counts them.
    ''' </summary>
    Private p_intDelContractID() As Integer                                         '削除契約ID
    Private p_intDelDataCnt As Integer                                              '削除数

    Private p_usrViewRireki() As usrViewRireki                                      '表示用
    Private p_usrSpotView() As usrViewRireki                                        '表示用
    Private p_intViewCnt As Integer                                                 '表示用件数
    ''' <summary>
    ''' One cursor shared by the change-history view and the spot view; clearing either view resets
    ''' it, so the two lists cannot be walked at the same time.
    ''' </summary>
    Private p_intViewInx As Integer                                                 '表示用インデックス

    Private p_intViewSpotCnt As Integer


    ''' <summary>
    ''' Contract IDs whose spot history is removed on save in a single DELETE with an IN list.
    ''' </summary>
    Private p_intDelSpotContractID() As Integer                                     '削除契約ID
    Private p_intDelSpotCnt As Integer                                              '削除数


    ''' <summary>
    ''' Per-contract history for the day lookups; p_intContractInx selects the contract they read.
    ''' </summary>
    Private p_usrDailyContract() As usrDailyContract
    Private p_intContractInx As Integer
    Private p_intDailyInx As Integer

    ''' <summary>
    ''' The bound is checked before the increment, so the cursor can reach p_intViewCnt, one past
    ''' the last entry; a Log property read there fails on the array bound and a further call
    ''' throws. Example: with 3 entries the calls move 0 to 1, 2 and 3, and the fourth call throws.
    ''' </summary>
    Public Sub NextData()
        If p_intViewInx >= p_intViewCnt Then
            Throw New ArgumentOutOfRangeException
        End If
        p_intViewInx = p_intViewInx + 1
    End Sub
    ''' <summary>
    ''' Same rule as NextData but bounded by the spot count; it moves the cursor shared with the
    ''' change-history view.
    ''' </summary>
    Public Sub NextSpotData()
        If p_intViewInx >= p_intViewSpotCnt Then
            Throw New ArgumentOutOfRangeException
        End If
        p_intViewInx = p_intViewInx + 1
    End Sub
    ''' <summary>
    ''' Checked before decrementing, so from 0 the cursor moves to -1 and only a call made at -1
    ''' throws.
    ''' </summary>
    Public Sub PrevData()
        If p_intViewInx < 0 Then
            Throw New ArgumentOutOfRangeException
        End If
        p_intViewInx = p_intViewInx - 1
    End Sub
    Public Sub FirstData()
        p_intViewInx = CON_DAITYOU_ROCKZERO
    End Sub
    Public ReadOnly Property DataCount() As Integer
        Get
            DataCount = p_intViewCnt
        End Get
    End Property
    ''' <summary>
    ''' GS_ContractRirekiView appends after p_intViewCnt, so this must run before a reload to start
    ''' the list over; it also rewinds the cursor the spot view shares.
    ''' </summary>
    Public Sub LogViewClear()
        p_intViewCnt = CON_DAITYOU_ROCKZERO
        p_intViewInx = CON_DAITYOU_ROCKZERO
        Erase p_usrViewRireki

    End Sub
    Public ReadOnly Property DataSCount() As Integer
        Get
            DataSCount = p_intViewSpotCnt
        End Get
    End Property
    ''' <summary>
    ''' Rewinds the shared cursor too, so clearing the spot list also moves the change-history view
    ''' back to its first entry.
    ''' </summary>
    Public Sub LogSpotClear()
        p_intViewInx = CON_DAITYOU_ROCKZERO
        p_intViewSpotCnt = CON_DAITYOU_ROCKZERO
        Erase p_usrSpotView
    End Sub
    ''' <summary>
    ''' Drops staged history and spot rows, pending deletions and both view lists. The day-lookup
    ''' data and the item-change flag are left as they are; GS_ContractDailyDate_Clear empties the
    ''' former.
    ''' </summary>
    Public Sub Clear()
        Erase p_usrContractRireki
        Erase p_usrContractUpdate
        Erase p_usrContractSpotLog
        p_intDataCnt = CON_DAITYOU_ROCKZERO
        p_intSDataCnt = CON_DAITYOU_ROCKZERO
        Erase p_intDelContractID
        p_intDelDataCnt = CON_DAITYOU_ROCKZERO
        p_intViewCnt = CON_DAITYOU_ROCKZERO
        p_intViewInx = CON_DAITYOU_ROCKZERO
        p_intViewSpotCnt = CON_DAITYOU_ROCKZERO


        Erase p_usrViewRireki
        Erase p_usrSpotView

        Erase p_intDelSpotContractID
        p_intDelSpotCnt = CON_DAITYOU_ROCKZERO


    End Sub

    ''' <summary>
    ''' Reads the change-history entry at the shared cursor; with nothing loaded the array is
    ''' Nothing and the read fails.
    ''' </summary>
    Public ReadOnly Property LogDetail() As String
        Get
            LogDetail = p_usrViewRireki(p_intViewInx).strDetail
        End Get
    End Property
    Public ReadOnly Property LogDateTime() As String
        Get
            LogDateTime = p_usrViewRireki(p_intViewInx).strDateTime
        End Get
    End Property
    Public ReadOnly Property LogSyohinName() As String
        Get
            LogSyohinName = p_usrViewRireki(p_intViewInx).strSyohinName
        End Get
    End Property

    ''' <summary>
    ''' The getters from here on read p_usrSpotView at the same shared cursor, so they are valid
    ''' only while the cursor is below DataSCount.
    ''' </summary>
    Public ReadOnly Property SpotContractID As Object
        Get
            SpotContractID = p_usrSpotView(p_intViewInx).intContractID
        End Get
    End Property
    Public ReadOnly Property LogAddTime() As String
        Get
            LogAddTime = p_usrSpotView(p_intViewInx).strDateTime
        End Get
    End Property
    Public ReadOnly Property LogSyohinSName() As String
        Get
            LogSyohinSName = p_usrSpotView(p_intViewInx).strSyohinName
        End Get
    End Property

    Public ReadOnly Property LogSyohinCode() As String
        Get
            LogSyohinCode = p_usrSpotView(p_intViewInx).strSyohinCD
        End Get
    End Property

    Public ReadOnly Property LogSyohinBranch() As String
        Get
            LogSyohinBranch = p_usrSpotView(p_intViewInx).strSyohinEdaCD
        End Get
    End Property
    ''' <summary>
    ''' Widened to Decimal from the Integer field the spot row was read into.
    ''' </summary>
    Public ReadOnly Property LogPrice() As Decimal
        Get
            LogPrice = p_usrSpotView(p_intViewInx).intPrice
        End Get
    End Property
    Public ReadOnly Property LogSpotYMD() As Date
        Get
            LogSpotYMD = p_usrSpotView(p_intViewInx).dteSpotYMD
        End Get
    End Property
    Public ReadOnly Property LogItemCnt() As Integer
        Get
            LogItemCnt = p_usrSpotView(p_intViewInx).intItemCnt
        End Get
    End Property


    Public Property ChangeItemFLG() As Boolean
        Get
            ChangeItemFLG = p_blnChangeItemFlg
        End Get
        Set(ByVal Value As Boolean)
            p_blnChangeItemFlg = Value
        End Set
    End Property
    ''' <summary>
    ''' Stamps one client ID on every staged before, after and spot row, so an ID that becomes known
    ''' only after staging still reaches the ClientID column; the inserts take ClientID from the
    ''' after rows and the spot rows.
    ''' </summary>
    Public Sub GS_SetClientID(ByVal intClientiD As Integer)

        Dim intLoopCnt As Integer

        For intLoopCnt = 0 To p_intDataCnt - 1

            p_usrContractRireki(intLoopCnt).intClientID = intClientiD

            p_usrContractUpdate(intLoopCnt).intClientID = intClientiD


        Next

        For intLoopCnt = 0 To p_intSDataCnt - 1

            p_usrContractSpotLog(intLoopCnt).intClientID = intClientiD

        Next


    End Sub
    ''' <summary>
    ''' Copies contract IDs from clsContract onto staged rows linked by RenkeiID. Only contracts
    ''' whose RenkeiID is zero or less are processed: for a normal contract every staged pair with
    ''' an equal intRenkeiID takes its ContractID, and for a spot contract each staged spot row
    ''' whose intContractID equals that RenkeiID is overwritten with the ContractID.
    ''' </summary>
    Public Sub GS_SetContractID(ByVal clsContract As clsDaityoContract)

        Dim intLoopCnt As Integer               'ループカウンタ
        Dim intLoopCnt2 As Integer              'ループカウンタ



        For intLoopCnt = 0 To clsContract.DataCount - 1

            ' A positive RenkeiID leaves every staged row untouched.
            If clsContract.RenkeiID(intLoopCnt) > 0 Then

                'do nothing
            Else

                If clsContract.SpotFlg(intLoopCnt) = clsDaityoContract.enuSpot.Nomal Then

                    For intLoopCnt2 = 0 To p_intDataCnt - 1

                        If p_usrContractRireki(intLoopCnt2).intRenkeiID = clsContract.RenkeiID(intLoopCnt) Then

                            ' Both snapshots get the ID because PS_SetContractRirekiID and
                            ' GF_GetMaxRirekiID read the before array while the INSERT takes
                            ' ContractID from the after array.
                            p_usrContractRireki(intLoopCnt2).intContractID = clsContract.ContractID(intLoopCnt)

                            p_usrContractUpdate(intLoopCnt2).intContractID = clsContract.ContractID(intLoopCnt)

                        End If
                    Next
                Else

                    For intLoopCnt2 = 0 To p_intSDataCnt - 1

                        If p_usrContractSpotLog(intLoopCnt2).intContractID = clsContract.RenkeiID(intLoopCnt) Then

                            p_usrContractSpotLog(intLoopCnt2).intContractID = clsContract.ContractID(intLoopCnt)

                        End If

                    Next

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the next free RirekiID of a contract for the current dealer, and for the shop under
    ''' series "1.6": MAX(RirekiID) plus 1. MAX returns one row even when no history matches, so its
    ''' null becomes 0 and a new contract gets 1. This overload opens and closes its own connection
    ''' and returns 0 when opening or reading fails.
    ''' </summary>
    Public Function GF_GetMaxRirekiID(ByVal intContractID As Integer, ByVal intShopID As Integer) As Integer

        Dim objDBInfo As clsDB
        Dim objDRContractInfo As System.Data.Odbc.OdbcDataReader
        Dim intRirekiID As Integer
        Dim strSQL As String = ""

        objDBInfo = New clsDB
        objDRContractInfo = Nothing

        strSQL = " SELECT Max(RirekiID) As MaxRirekiID "
        strSQL += " FROM TblContractRireki "
        strSQL += " WHERE ContractID = " & intContractID

        ' ShopID filtering applies only when gstrVersionSeries is "1.6"; g_MltiBasedFlg then
        ' chooses between the given shop and shop 1. The same pattern recurs in every query of
        ' this class.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                strSQL += " AND ShopID = " & intShopID
            Else
                strSQL += " AND ShopID = 1"
            End If
        End If

        strSQL += " AND HanbaitenID = " & gintHanbaitenId

        If Not objDBInfo.GF_DBOpen = True Then
            objDBInfo.GS_DBClose()
            Return CON_DAITYOU_ROCKZERO
        End If

        ' On a failed read both the reader and the connection are closed before 0 is returned.
        If Not objDBInfo.GF_DBReader(strSQL, objDRContractInfo, CType(-1, CommandBehavior)) = True Then

            objDBInfo.GS_DRClose(objDRContractInfo)
            objDBInfo.GS_DBClose()

            Return CON_DAITYOU_ROCKZERO
        End If

        If objDRContractInfo.HasRows = True Then

            While objDRContractInfo.Read

                ' A null maximum becomes 0 before 1 is added. Example: existing RirekiIDs 1 to 4
                ' give 5.
                intRirekiID = (GS_NullToIIf(objDRContractInfo.Item("MaxRirekiID"), CON_DAITYOU_ROCKZERO) + 1)

            End While

        Else

            ' Reached only when the reader reports no row at all; handled like a contract without
            ' history.
            intRirekiID = 1
        End If

        objDBInfo.GS_DRClose(objDRContractInfo)
        objDBInfo.GS_DBClose()

        Return intRirekiID

    End Function

    ''' <summary>
    ''' Same result as the overload above, but it reads through the caller's transaction on
    ''' clsDBInfo and leaves the connection open; PF_ContractInsert and PF_ContractPrevInsert use
    ''' this one so the lookup runs inside the save.
    ''' </summary>
    Public Function GF_GetMaxRirekiID(ByVal intContractID As Integer, ByVal clsDBInfo As clsDB, ByVal intShopID As Integer) As Integer

        Dim objDRContractInfo As System.Data.Odbc.OdbcDataReader
        Dim intRirekiID As Integer
        Dim strSQL As String = ""

        objDRContractInfo = Nothing

        strSQL = " SELECT Max(RirekiID) As MaxRirekiID "
        strSQL += " FROM TblContractRireki "
        strSQL += " WHERE ContractID = " & intContractID

        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                strSQL += " AND ShopID = " & intShopID
            Else
                strSQL += " AND ShopID = 1"
            End If
        End If

        strSQL += " AND HanbaitenID = " & gintHanbaitenId

        ' On failure only the reader is closed, since the connection belongs to the caller, and 0
        ' is returned.
        If Not clsDBInfo.GF_TranDBReader(strSQL, objDRContractInfo, CType(-1, CommandBehavior), False) = True Then

            clsDBInfo.GS_DRClose(objDRContractInfo)

            Return CON_DAITYOU_ROCKZERO
        End If

        If objDRContractInfo.HasRows = True Then

            While objDRContractInfo.Read

                intRirekiID = (GS_NullToIIf(objDRContractInfo.Item("MaxRirekiID"), CON_DAITYOU_ROCKZERO) + 1)

            End While

        Else

            intRirekiID = 1
        End If

        clsDBInfo.GS_DRClose(objDRContractInfo)

        Return intRirekiID

    End Function
    ''' <summary>
    ''' Numbers staged rows per contract so several rows for one contract get distinct RirekIDs at
    ''' insert. The first pass counts rows per contract ID with a counter starting at 0, so it ends
    ''' at count minus 1; the second pass walks backwards handing out the counter and decrementing
    ''' it. Example: contract 8 staged at indexes 0, 2 and 4 ends with counter 2, then index 4 gets
    ''' 2, index 2 gets 1 and index 0 gets 0.
    ''' </summary>
    Private Sub PS_SetContractRirekiID(ByRef usrContractRireki() As usrContractRireki)
        Dim blnCheckPlc As Boolean = False
        Dim intSearchInx As Integer
        Dim intDataCnt As Integer
        Dim intClientInx As Integer
        Dim intContractID() As Integer = Nothing
        Dim intRirekiID() As Integer = Nothing

        ' Nothing means nothing is staged; the second pass reads intContractID.Length and needs
        ' the first pass to have created it.
        If usrContractRireki Is Nothing Then
            Exit Sub
        End If

        intDataCnt = CON_DAITYOU_ROCKZERO

        For intClientInx = CON_DAITYOU_ROCKZERO To usrContractRireki.Length - 1

            If intContractID Is Nothing = False Then

                For intSearchInx = CON_DAITYOU_ROCKZERO To intContractID.Length - 1

                    If intContractID(intSearchInx) = usrContractRireki(intClientInx).intContractID Then

                        intRirekiID(intSearchInx) += 1

                        blnCheckPlc = True

                        Exit For
                    End If

                Next

            End If

            ' A contract ID not seen yet is appended with counter 0.
            If blnCheckPlc = False Then

                ReDim Preserve intContractID(intDataCnt)
                ReDim Preserve intRirekiID(intDataCnt)

                intContractID(intDataCnt) = usrContractRireki(intClientInx).intContractID
                intRirekiID(intDataCnt) = CON_DAITYOU_ROCKZERO
                intDataCnt = intDataCnt + 1
            End If

            blnCheckPlc = False

        Next

        ' intDataCnt is reused here as the search index into the per-contract lists.
        For intClientInx = usrContractRireki.Length - 1 To 0 Step -1

            For intDataCnt = CON_DAITYOU_ROCKZERO To intContractID.Length - 1

                If usrContractRireki(intClientInx).intContractID = intContractID(intDataCnt) Then

                    usrContractRireki(intClientInx).intContractRirekiID = intRirekiID(intDataCnt)

                    intRirekiID(intDataCnt) -= 1

                    Exit For

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Stages the before snapshot of contract row intContractInx and returns through intRirekiID
    ''' the handle GS_AfterContractLog uses to find the same slot. The handle starts at the current
    ''' count and is bumped past any handle already in use, so it stays unique among staged rows
    ''' even after DeleteContract has shifted them. The after slot gets only the handle here;
    ''' GS_AfterContractLog fills the rest.
    ''' </summary>
    Public Sub GS_BeforeContractLog(ByVal clsContract As clsDaityoContract, ByVal intContractInx As Integer, ByVal intActionInx As Integer, ByRef intRirekiID As Integer, Optional ByVal blnCheck As Boolean = False)

        ' With the item-change flag on, add-item actions are not logged and intRirekiID is left as
        ' passed; GS_AfterContractLog skips the same case, so no half-filled pair is left.
        If p_blnChangeItemFlg = True And intActionInx = CON_MNU_ADD_ITEM Then
            Exit Sub
        End If
        ReDim Preserve p_usrContractRireki(p_intDataCnt)

        ReDim Preserve p_usrContractUpdate(p_intDataCnt)

        ' Example: with 3 staged rows holding handles 0, 1 and 3, the candidate 3 is taken, so
        ' PF_ChkContractRireki moves it to 4.
        intRirekiID = p_intDataCnt

        intRirekiID = PF_ChkContractRireki(intRirekiID)

        With p_usrContractRireki(p_intDataCnt)

            .intRirekiID = intRirekiID
            .intActionID = intActionInx

            ' blnCheck marks the row LOGDATA_CHGDATA whatever the action; such rows are hidden
            ' from the history view and left alone by GS_ContractRireki's re-marking.
            If blnCheck = False Then

                If intActionInx = CON_MNU_ADD_ITEM Then

                    .intAddNewFlg = LOGDATA_ADDNEW

                Else

                    If p_blnChangeItemFlg = True Then

                        .intAddNewFlg = LOGDATA_NOTDATA

                    Else

                        .intAddNewFlg = LOGDATA_UPDATE

                    End If

                End If

            Else

                .intAddNewFlg = LOGDATA_CHGDATA

            End If


            ' These values end up in the P-prefixed columns and ChangeDate of the inserted row.
            .intSyohinID = clsContract.SyohinID(intContractInx)
            .intRecordID = clsContract.SyohinRecordID(intContractInx)
            .intClientID = clsContract.ClientID
            .intContractID = clsContract.ContractID(intContractInx)                                 '契約ID
            .dteChangeTime = Now
            .intEmpID = clsContract.EmployeeID
            .intMon = clsContract.Mon(intContractInx)
            .intTue = clsContract.Tue(intContractInx)
            .intWed = clsContract.Wed(intContractInx)                                               '水曜日
            .intThu = clsContract.Thu(intContractInx)
            .intFri = clsContract.Fri(intContractInx)
            .intSat = clsContract.Sat(intContractInx)
            .intSun = clsContract.Sun(intContractInx)
            .decPrice = clsContract.Price(intContractInx)
            ' GS_NullToIIf turns a null pattern into 0; the value is later inserted unquoted as
            ' the numeric DeliveryTypeID.
            .strPattern = GS_NullToIIf(clsContract.Pattern(intContractInx), CON_DAITYOU_ROCKZERO) '新パターン(第1，2，3の条件)
            .strPatternData = clsContract.PatternData(intContractInx)                               '新パターンデータ（選択月，曜日）
            .intHolidayType = clsContract.HolidayType(intContractInx)                               '休配タイプ
            .dteStartYMD = clsContract.StartYMD(intContractInx)                                     '契約開始日             
            .dteEndYMD = clsContract.EndYMD(intContractInx)                                         '契約終了日
            .dteRestStartYMD = clsContract.RestStartYMD(intContractInx)                             '休配開始
            .dteRestEndYMD = clsContract.RestEndYMD(intContractInx)                                 '休配終了

            .intRenkeiID = clsContract.RenkeiID(intContractInx)

        End With

        With p_usrContractUpdate(p_intDataCnt)

            .intRirekiID = intRirekiID

        End With

        p_intDataCnt = p_intDataCnt + 1

    End Sub
    ''' <summary>
    ''' Fills the after slot paired with the before snapshot whose handle is intRirekiID, using the
    ''' same flag rules as GS_BeforeContractLog. It needs an earlier GS_BeforeContractLog call that
    ''' staged that handle; without one the index is -1 and the With block fails on the array bound.
    ''' </summary>
    Public Sub GS_AfterContractLog(ByVal clsContract As clsDaityoContract, ByVal intContractInx As Integer, ByVal intActionInx As Integer, ByRef intRirekiID As Integer, Optional ByVal blnCheck As Boolean = False)

        Dim intPInx As Integer

        If p_blnChangeItemFlg = True And intActionInx = CON_MNU_ADD_ITEM Then
            Exit Sub
        End If

        ' The handle, not the position, identifies the pair, because DeleteContract may have
        ' shifted the arrays since the before call.
        intPInx = PF_GetContractRirekiInx(intRirekiID)

        With p_usrContractUpdate(intPInx)

            .intActionID = intActionInx

            If blnCheck = False Then

                If intActionInx = CON_MNU_ADD_ITEM Then

                    .intAddNewFlg = LOGDATA_ADDNEW

                Else

                    If p_blnChangeItemFlg = True Then

                        .intAddNewFlg = LOGDATA_NOTDATA

                    Else

                        .intAddNewFlg = LOGDATA_UPDATE

                    End If

                End If

            Else

                .intAddNewFlg = LOGDATA_CHGDATA

            End If


            .intSyohinID = clsContract.SyohinID(intContractInx)
            .intRecordID = clsContract.SyohinRecordID(intContractInx)
            .intEmpID = clsContract.EmployeeID
            .intClientID = clsContract.ClientID
            .intContractID = clsContract.ContractID(intContractInx)                 '契約ID
            .dteChangeTime = Now
            .intMon = clsContract.Mon(intContractInx)

            .intTue = clsContract.Tue(intContractInx)
            .intWed = clsContract.Wed(intContractInx)                          '水曜日
            .intThu = clsContract.Thu(intContractInx)
            .intFri = clsContract.Fri(intContractInx)
            .intSat = clsContract.Sat(intContractInx)
            .intSun = clsContract.Sun(intContractInx)                          '日曜日
            .decPrice = clsContract.Price(intContractInx)
            .strPattern = GS_NullToIIf(clsContract.Pattern(intContractInx), CON_DAITYOU_ROCKZERO)        '新パターン(第1，2，3の条件)
            .strPatternData = clsContract.PatternData(intContractInx)               '新パターンデータ（選択月，曜日）
            .intHolidayType = clsContract.HolidayType(intContractInx)
            .dteStartYMD = clsContract.StartYMD(intContractInx)             '契約開始日             
            .dteEndYMD = clsContract.EndYMD(intContractInx)                         '契約終了日
            .dteRestStartYMD = clsContract.RestStartYMD(intContractInx)             '休配開始
            .dteRestEndYMD = clsContract.RestEndYMD(intContractInx)                 '休配終了
            .intRenkeiID = clsContract.RenkeiID(intContractInx)

        End With

        ' For an item change the before row also takes the new RenkeiID and ContractID, so
        ' PS_SetContractRirekiID groups it and GF_GetMaxRirekiID numbers it under the contract
        ' after the switch.
        If intActionInx = CON_MNU_CHANGE_ITEM Then
            p_usrContractRireki(intPInx).intRenkeiID = clsContract.RenkeiID(intContractInx)
            p_usrContractRireki(intPInx).intContractID = clsContract.ContractID(intContractInx)
        End If

    End Sub

    ''' <summary>
    ''' Stages one spot-delivery row for contract row intContractInx. It is skipped when a staged
    ''' before row already carries the same RenkeiID, as PF_GetRirekiInx finds over
    ''' p_usrContractRireki.
    ''' </summary>
    Public Sub GS_AddSpotLogData(ByVal clsContract As clsDaityoContract, ByVal intContractInx As Integer)

        Dim intInx As Integer

        intInx = PF_GetRirekiInx(clsContract.RenkeiID(intContractInx))

        If 0 <= intInx Then
            Exit Sub
        End If

        ReDim Preserve p_usrContractSpotLog(p_intSDataCnt)

        With p_usrContractSpotLog(p_intSDataCnt)

            .intClientID = clsContract.ClientID
            .intContractID = clsContract.ContractID(intContractInx)
            .dteChangeTime = Now                                            '実行時間
            .dteSpotYMD = clsContract.SpotYMD(intContractInx)               '配達年月日
            .intItemCnt = clsContract.ItemCnt(intContractInx)               '個数
            .intRecordID = clsContract.SyohinRecordID(intContractInx)
            .decPrice = clsContract.Price(intContractInx)                   '単価
            .intSyohinID = clsContract.SyohinID(intContractInx)                 '商品ID
            .intSyohinEdaID = clsContract.SyohinEdaID(intContractInx)       '枝ID
            .intRenkeiID = clsContract.RenkeiID(intContractInx)             '連携ID

        End With

        p_intSDataCnt = p_intSDataCnt + 1

    End Sub

    ''' <summary>
    ''' Linear search for the staged index that holds a handle; -1 when none does.
    ''' </summary>
    Private Function PF_GetContractRirekiInx(ByVal intRirekiID As Integer) As Integer

        Dim intInx As Integer

        For intInx = CON_DAITYOU_ROCKZERO To p_intDataCnt - 1

            If intRirekiID = p_usrContractRireki(intInx).intRirekiID Then

                Return intInx

            End If

        Next

        Return -1

    End Function
    ''' <summary>
    ''' Returns the smallest value at or above the candidate, with negatives raised to 0, that no
    ''' staged before row uses. Each hit bumps the candidate and restarts the scan from index 0,
    ''' because the new value may match a row already passed. Example: staged handles 2, 0 and 1
    ''' with candidate 0 go 0 to 1 to 2 to 3, and 3 is returned.
    ''' </summary>
    Private Function PF_ChkContractRireki(ByVal intRirekiID As Integer) As Integer

        Dim intInx As Integer


        If intRirekiID < CON_DAITYOU_ROCKZERO Then
            intRirekiID = CON_DAITYOU_ROCKZERO
        End If

        intInx = CON_DAITYOU_ROCKZERO

        Do Until intInx >= p_intDataCnt

            If intRirekiID = p_usrContractRireki(intInx).intRirekiID Then

                intRirekiID = intRirekiID + 1

                intInx = CON_DAITYOU_ROCKZERO

            Else

                intInx = intInx + 1

            End If

        Loop

        Return intRirekiID

    End Function
    ''' <summary>
    ''' First staged before row with the given RenkeiID, or -1. Matching is plain equality, so 0
    ''' matches any row staged with RenkeiID 0.
    ''' </summary>
    Private Function PF_GetRirekiInx(ByVal intRenkeiID As Integer) As Integer

        Dim intInx As Integer

        For intInx = CON_DAITYOU_ROCKZERO To p_intDataCnt - 1

            If intRenkeiID = p_usrContractRireki(intInx).intRenkeiID Then

                Return intInx

            End If

        Next

        Return -1

    End Function
    ''' <summary>
    ''' Writes everything staged into the open transaction on clsDBInfo in a fixed order: history
    ''' inserts, whole-contract deletions, then spot deletions. Nothing is committed or rolled back
    ''' here. Because the deletes run after the inserts, rows just inserted for a contract listed in
    ''' p_intDelContractID are removed too.
    ''' </summary>
    Public Sub GS_ContractRirekiSave(ByVal clsDBInfo As clsDB, ByVal intShopID As Integer)

        Dim intLoopCnt As Integer
        Dim strSQL As String
        Dim objError As Exception

        ' The per-contract offsets must be set before any insert reads them.
        PS_SetContractRirekiID(p_usrContractRireki)

        For intLoopCnt = CON_DAITYOU_ROCKZERO To p_intDataCnt - 1

            Try

                strSQL = PF_ContractInsert(intLoopCnt, clsDBInfo, intShopID)

                clsDBInfo.GF_TranDBExecute(strSQL, False)

            Catch ex As Exception

                ' When the full insert throws, its message is shown and an INSERT without the
                ' PDeliveryTypeData column is tried; a failure there is only shown as well, so the
                ' loop goes on with the next row either way.
                MsgBox(ex.Message)

                Try

                    strSQL = PF_ContractPrevInsert(intLoopCnt, clsDBInfo, intShopID)

                    clsDBInfo.GF_TranDBExecute(strSQL, False)

                Catch objError

                    MsgBox(objError.Message)

                End Try

            End Try
        Next

        ' One DELETE per queued ID removes that contract's whole history for the current dealer
        ' and shop.
        For intLoopCnt = CON_DAITYOU_ROCKZERO To p_intDelDataCnt - 1

            strSQL = PF_ContractDelete(intLoopCnt, intShopID)

            clsDBInfo.GF_TranDBExecute(strSQL, False)

        Next

        ' Skipped when nothing is queued, so PF_SpotContractDelete never has to build an empty IN
        ' list.
        If p_intDelSpotCnt > CON_DAITYOU_ROCKZERO Then

            strSQL = PF_SpotContractDelete(intShopID)

            clsDBInfo.GF_TranDBExecute(strSQL, False)

        End If

    End Sub

    ''' <summary>
    ''' Inserts each staged spot row into TblSpotRireki in the caller's transaction; an exception
    ''' here is not caught and passes to the caller, leaving later rows unwritten.
    ''' </summary>
    Public Sub GS_ContractSpotSave(ByVal clsDBInfo As clsDB, ByVal intShopID As Integer)

        Dim intInx As Integer
        Dim strSQL As String

        For intInx = CON_DAITYOU_ROCKZERO To p_intSDataCnt - 1

            strSQL = PF_ContractInsertSpot(intInx, intShopID)

            clsDBInfo.GF_TranDBExecute(strSQL, False)

        Next

    End Sub

    ''' <summary>
    ''' Re-marks history rows lying between stop-item entries of one contract. Each pass reads the
    ''' first stop row, ActionID CON_MNU_STOP_ITEM with flag UPDATE or NOTDATA, whose RirekiID
    ''' exceeds intPrevRirekiID. It then sets AddNewFlg to LOGDATA_DELDATA and PDeliveryStopEndYMD
    ''' on every non-CHGDATA row of the contract in an open RirekiID range ending below that stop
    ''' row. The loop ends when no further stop row exists or a read fails.
    ''' </summary>
    Public Sub GS_ContractRireki(ByVal clsDBInfo As clsDB, ByVal intContractID As Integer, ByVal intShopID As Integer)

        Dim strSQL As String
        Dim objDRContract As System.Data.Odbc.OdbcDataReader
        Dim intBaseRirekiID As Integer
        Dim intBeforeRirekiID As Integer
        Dim intPrevRirekiID As Integer = CON_DAITYOU_ROCKZERO       '契約履歴ID
        Dim intBPDeliveryEndYMD As Integer                          '前回配達終了日
        Dim intBDeliveryEndYMD As Integer                           '配達終了日
        Dim intLoopCnt As Integer = 1

        objDRContract = Nothing

        Do

            strSQL = " SELECT RirekiID, PDeliveryEndYMD, DeliveryEndYMD "
            strSQL += " FROM TblContractRireki "
            strSQL += " WHERE ContractID = " & intContractID

            If gstrVersionSeries = "1.6" Then

                If g_MltiBasedFlg = True Then
                    strSQL += " AND ShopID = " & intShopID
                Else
                    strSQL += " AND ShopID = 1"
                End If

            End If

            strSQL += " AND HanbaitenID = " & gintHanbaitenId
            ' Searching forward from the last stop row handled visits each stop row once.
            strSQL += " AND RirekiID > " & intPrevRirekiID
            strSQL += " AND ((ActionID = " & CON_MNU_STOP_ITEM
            strSQL += " AND AddNewFlg = " & LOGDATA_UPDATE & ") "
            strSQL += " OR (ActionID = " & CON_MNU_STOP_ITEM
            strSQL += " AND AddNewFlg = " & LOGDATA_NOTDATA & ")) "
            strSQL += " ORDER BY  RirekiID"

            If Not clsDBInfo.GF_TranDBReader(strSQL, objDRContract, CType(-1, CommandBehavior), False) = True Then
                Exit Sub
            End If

            If Not objDRContract.HasRows = True Then

                clsDBInfo.GS_DRClose(objDRContract)

                Exit Do

            End If

            ' Only the first row is used; the reader is closed before the UPDATE runs on the same
            ' transaction.
            objDRContract.Read()
            intBeforeRirekiID = CType(objDRContract.Item("RirekiID"), Integer)
            intBPDeliveryEndYMD = CType(GS_NullToIIf(objDRContract.Item("PDeliveryEndYMD"), CON_DAITYOU_ROCKZERO), Integer)
            intBDeliveryEndYMD = CType(objDRContract.Item("DeliveryEndYMD"), Integer)
            clsDBInfo.GS_DRClose(objDRContract)
            strSQL = " UPDATE TblContractRireki SET "
            strSQL += " AddNewFlg = " & LOGDATA_DELDATA & ", "

            ' PDeliveryStopEndYMD gets the earlier of the stop row's previous and new end days, a
            ' previous end of 0 counting as absent. Example: previous 5 and new 9 give 5; previous
            ' 0 and new 9 give 9; previous 12 and new 9 give 9.
            If intBPDeliveryEndYMD < intBDeliveryEndYMD And intBPDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then
                strSQL += " PDeliveryStopEndYMD = " & intBPDeliveryEndYMD
            Else
                strSQL += " PDeliveryStopEndYMD = " & intBDeliveryEndYMD
            End If

            strSQL += " WHERE ContractID = " & intContractID
            strSQL += " AND AddNewFlg <> " & LOGDATA_CHGDATA & " "

            If gstrVersionSeries = "1.6" Then

                If g_MltiBasedFlg = True Then

                    strSQL += " AND ShopID = " & intShopID

                Else

                    strSQL += " AND ShopID = 1"
                End If

            End If

            strSQL += " AND HanbaitenID = " & gintHanbaitenId

            ' The lower bound of the range is the smaller of intBaseRirekiID and intPrevRirekiID.
            If intBaseRirekiID > intPrevRirekiID Then

                strSQL += " AND RirekiID > " & intPrevRirekiID

            Else

                strSQL += " AND RirekiID > " & intBaseRirekiID
            End If

            strSQL += " AND RirekiID < " & intBeforeRirekiID

            clsDBInfo.GF_TranDBExecute(strSQL, False)

            ' Tracks runs of consecutive stop rows: while they arrive at base+1, base+2 and so on,
            ' the base stays and intLoopCnt grows, and a gap moves the base to the old prev.
            ' Example from 0: stop rows 1, 2 and 6 update nothing, then row 1, then rows 1 to 5;
            ' base becomes 2 and prev 6, so a stop row 9 then updates rows 3 to 8.
            If intBaseRirekiID + intLoopCnt <> intBeforeRirekiID Then

                intBaseRirekiID = intPrevRirekiID
                intPrevRirekiID = intBeforeRirekiID

                intLoopCnt = 1

            Else

                intPrevRirekiID = intBeforeRirekiID

                intLoopCnt = intLoopCnt + 1

            End If

        Loop

    End Sub
    ''' <summary>
    ''' Builds the INSERT for staged pair intContractInx: the before row fills ChangeDate and the
    ''' P-prefixed columns, the after row fills ClientID, ContractID and the plain columns. Column
    ''' names and values are appended in step, so a new column has to be added to both lists at the
    ''' same point.
    ''' </summary>
    Private Function PF_ContractInsert(ByVal intContractInx As Integer, ByVal clsDBInfo As clsDB, ByVal intShopID As Integer) As String

        Dim objDB As New clsDB

        Dim strColumn As String
        Dim strValue As String
        Dim strSQL As String

        With p_usrContractRireki(intContractInx)

            strColumn = " ChangeDate,"

            strValue = "'" & GF_DateToInt(.dteChangeTime, enuChangeYMD.ChangeYYYYMMDD) & "', "

            strColumn = strColumn & " RirekiID,"

            ' RirekiID is the next free ID read through the transaction plus the per-contract
            ' offset. Example: a lookup returning 5 and an offset of 1 give 6.
            strValue = strValue & GF_GetMaxRirekiID(.intContractID, clsDBInfo, intShopID) + .intContractRirekiID & ", "
            strColumn = strColumn & " AddNewFlg,"

            strValue = strValue & .intAddNewFlg & ", "

            strColumn = strColumn & " ActionID,"

            strValue = strValue & .intActionID & ", "

            strColumn = strColumn & " PSyohinID,"

            strValue = strValue & .intSyohinID & ", "

            strColumn = strColumn & " PSyohinRecordID,"

            strValue = strValue & .intRecordID & ", "

            strColumn = strColumn & " PDeliveryCourseKBN,"

            strValue = strValue & .intDeliCourseKBN & ", "

            strColumn = strColumn & " PDeliveryTypeID,"

            ' Inserted unquoted, so the pattern must hold a number; a null pattern was already
            ' turned into 0 when staged.
            strValue = strValue & .strPattern & ", "

            strColumn = strColumn & " PDeliveryTypeData,"

            ' Single quotes are doubled so the pattern text cannot end the SQL string literal.
            strValue = strValue & "'" & Replace(.strPatternData, "'", "''") & "', "

            strColumn = strColumn & " PHoliDayDeliveryTypeID,"

            strValue = strValue & .intHolidayType & ", "

            strColumn = strColumn & " PMon,"

            strValue = strValue & .intMon & ", "

            strColumn = strColumn & " PTue,"

            strValue = strValue & .intTue & ", "

            strColumn = strColumn & " PWed,"

            strValue = strValue & .intWed & ", "

            strColumn = strColumn & " PThu,"

            strValue = strValue & .intThu & ", "

            strColumn = strColumn & " PFri,"

            strValue = strValue & .intFri & ", "

            strColumn = strColumn & " PSat,"

            strValue = strValue & .intSat & ", "

            strColumn = strColumn & " PSun,"

            strValue = strValue & .intSun & ", "

            strColumn = strColumn & " PPrice,"

            strValue = strValue & .decPrice & ", "

            strColumn = strColumn & " PEmp_ID,"

            strValue = strValue & .intEmpID & ", "

            strColumn = strColumn & " PDeliveryStartYMD,"

            strValue = strValue & GF_DateToInt(.dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryEndYMD,"

            strValue = strValue & GF_DateToInt(.dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryStopStartYMD,"

            strValue = strValue & GF_DateToInt(.dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryStopEndYMD,"

            strValue = strValue & GF_DateToInt(.dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

        End With


        With p_usrContractUpdate(intContractInx)

            strColumn = strColumn & " ClientID,"

            strValue = strValue & .intClientID & ", "

            strColumn = strColumn & " HanbaitenID,"

            strValue = strValue & gintHanbaitenId & ", "

            strColumn = strColumn & " SyohinID,"

            strValue = strValue & .intSyohinID & ", "

            strColumn = strColumn & " SyohinRecordID,"

            strValue = strValue & .intRecordID & ", "


            strColumn = strColumn & "ContractID,"

            strValue = strValue & .intContractID & ", "

            strColumn = strColumn & " DeliveryCourseKBN,"

            strValue = strValue & .intDeliCourseKBN & ", "

            strColumn = strColumn & " DeliveryTypeID,"

            strValue = strValue & .strPattern & ", "

            strColumn = strColumn & " DeliveryTypeData,"

            strValue = strValue & "'" & Replace(.strPatternData, "'", "''") & "', "

            strColumn = strColumn & " HoliDayDeliveryTypeID,"

            strValue = strValue & .intHolidayType & ", "

            strColumn = strColumn & " Mon,"

            strValue = strValue & .intMon & ", "

            strColumn = strColumn & " Tue,"

            strValue = strValue & .intTue & ", "

            strColumn = strColumn & " Wed,"

            strValue = strValue & .intWed & ", "

            strColumn = strColumn & " Thu,"

            strValue = strValue & .intThu & ", "

            strColumn = strColumn & " Fri,"

            strValue = strValue & .intFri & ", "

            strColumn = strColumn & " Sat,"

            strValue = strValue & .intSat & ", "

            strColumn = strColumn & " Sun,"

            strValue = strValue & .intSun & ", "

            strColumn = strColumn & " Price,"

            strValue = strValue & .decPrice & ", "

            strColumn = strColumn & " Emp_ID,"

            strValue = strValue & .intEmpID & ", "

            strColumn = strColumn & " DeliveryStartYMD,"

            strValue = strValue & GF_DateToInt(.dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryEndYMD,"

            strValue = strValue & GF_DateToInt(.dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryStopStartYMD,"

            strValue = strValue & GF_DateToInt(.dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryStopEndYMD,"

            strValue = strValue & GF_DateToInt(.dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "


            strColumn = strColumn & " PCNAME,"

            ' PCNAME, USERNAME and ADDDATE record the machine name, gstrUserId and the local time;
            ' ADDDATE goes in as the text of Now, so its format follows the current culture.
            strValue = strValue & "'" & My.Computer.Name & "', "

            strColumn = strColumn & " USERNAME,"

            strValue = strValue & "'" & Replace(gstrUserId, "'", "''") & "', "

            strColumn = strColumn & " ADDDATE"

            strValue = strValue & "'" & Now & "' "


            ' The ADDDATE value carries no trailing comma, so this branch supplies its own
            ' separator before the ShopID value.
            If gstrVersionSeries = "1.6" Then

                If g_MltiBasedFlg = True Then

                    strColumn = strColumn & ", ShopID"

                    strValue = strValue & "," & intShopID
                Else

                    strColumn = strColumn & ", ShopID"

                    strValue = strValue & ",1"

                End If
            End If

            strSQL = "INSERT INTO TblContractRireki (" & strColumn & ") VALUES (" & strValue & ");"

            Return strSQL

        End With
    End Function
    ''' <summary>
    ''' Fallback INSERT used when the full statement throws: the same row and the same RirekiID
    ''' rule, but without the PDeliveryTypeData column.
    ''' </summary>
    Private Function PF_ContractPrevInsert(ByVal intContractInx As Integer, ByVal clsDBInfo As clsDB, ByVal intShopID As Integer) As String

        Dim objDB As New clsDB

        Dim strColumn As String
        Dim strValue As String
        Dim strSQL As String

        With p_usrContractRireki(intContractInx)


            strColumn = " ChangeDate,"

            strValue = "'" & GF_DateToInt(.dteChangeTime, enuChangeYMD.ChangeYYYYMMDD) & "', "

            strColumn = strColumn & " RirekiID,"

            strValue = strValue & GF_GetMaxRirekiID(.intContractID, clsDBInfo, intShopID) + .intContractRirekiID & ", "
            strColumn = strColumn & " AddNewFlg,"

            strValue = strValue & .intAddNewFlg & ", "

            strColumn = strColumn & " ActionID,"

            strValue = strValue & .intActionID & ", "

            strColumn = strColumn & " PSyohinID,"

            strValue = strValue & .intSyohinID & ", "

            strColumn = strColumn & " PSyohinRecordID,"

            strValue = strValue & .intRecordID & ", "

            strColumn = strColumn & " PDeliveryCourseKBN,"

            strValue = strValue & .intDeliCourseKBN & ", "

            strColumn = strColumn & " PDeliveryTypeID,"

            strValue = strValue & .strPattern & ", "

            strColumn = strColumn & " PHoliDayDeliveryTypeID,"

            strValue = strValue & .intHolidayType & ", "

            strColumn = strColumn & " PMon,"

            strValue = strValue & .intMon & ", "

            strColumn = strColumn & " PTue,"

            strValue = strValue & .intTue & ", "

            strColumn = strColumn & " PWed,"

            strValue = strValue & .intWed & ", "

            strColumn = strColumn & " PThu,"

            strValue = strValue & .intThu & ", "

            strColumn = strColumn & " PFri,"

            strValue = strValue & .intFri & ", "

            strColumn = strColumn & " PSat,"

            strValue = strValue & .intSat & ", "

            strColumn = strColumn & " PSun,"

            strValue = strValue & .intSun & ", "

            strColumn = strColumn & " PPrice,"

            strValue = strValue & .decPrice & ", "

            strColumn = strColumn & " PEmp_ID,"

            strValue = strValue & .intEmpID & ", "

            strColumn = strColumn & " PDeliveryStartYMD,"

            strValue = strValue & GF_DateToInt(.dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryEndYMD,"

            strValue = strValue & GF_DateToInt(.dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryStopStartYMD,"

            strValue = strValue & GF_DateToInt(.dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PDeliveryStopEndYMD,"

            strValue = strValue & GF_DateToInt(.dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

        End With

        With p_usrContractUpdate(intContractInx)

            strColumn = strColumn & " ClientID,"

            strValue = strValue & .intClientID & ", "

            strColumn = strColumn & " HanbaitenID,"

            strValue = strValue & gintHanbaitenId & ", "

            strColumn = strColumn & " SyohinID,"

            strValue = strValue & .intSyohinID & ", "

            strColumn = strColumn & " SyohinRecordID,"

            strValue = strValue & .intRecordID & ", "


            strColumn = strColumn & "ContractID,"

            strValue = strValue & .intContractID & ", "

            strColumn = strColumn & " DeliveryCourseKBN,"

            strValue = strValue & .intDeliCourseKBN & ", "

            strColumn = strColumn & " DeliveryTypeID,"

            strValue = strValue & .strPattern & ", "

            strColumn = strColumn & " HoliDayDeliveryTypeID,"

            strValue = strValue & .intHolidayType & ", "

            strColumn = strColumn & " Mon,"

            strValue = strValue & .intMon & ", "

            strColumn = strColumn & " Tue,"

            strValue = strValue & .intTue & ", "

            strColumn = strColumn & " Wed,"

            strValue = strValue & .intWed & ", "

            strColumn = strColumn & " Thu,"

            strValue = strValue & .intThu & ", "

            strColumn = strColumn & " Fri,"

            strValue = strValue & .intFri & ", "

            strColumn = strColumn & " Sat,"

            strValue = strValue & .intSat & ", "

            strColumn = strColumn & " Sun,"

            strValue = strValue & .intSun & ", "

            strColumn = strColumn & " Price,"

            strValue = strValue & .decPrice & ", "

            strColumn = strColumn & " Emp_ID,"

            strValue = strValue & .intEmpID & ", "

            strColumn = strColumn & " DeliveryStartYMD,"

            strValue = strValue & GF_DateToInt(.dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryEndYMD,"

            strValue = strValue & GF_DateToInt(.dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryStopStartYMD,"

            strValue = strValue & GF_DateToInt(.dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " DeliveryStopEndYMD,"

            strValue = strValue & GF_DateToInt(.dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ", "

            strColumn = strColumn & " PCNAME,"

            strValue = strValue & "'" & My.Computer.Name & "', "

            strColumn = strColumn & " USERNAME,"

            strValue = strValue & "'" & Replace(gstrUserId, "'", "''") & "', "

            strColumn = strColumn & " ADDDATE"

            strValue = strValue & "'" & Now & "' "


            If gstrVersionSeries = "1.6" Then

                If g_MltiBasedFlg = True Then

                    strColumn = strColumn & ", ShopID"

                    strValue = strValue & ", " & intShopID
                Else

                    strColumn = strColumn & ", ShopID"

                    strValue = strValue & ", 1"

                End If
            End If

            strSQL = "INSERT INTO TblContractRireki (" & strColumn & ") VALUES (" & strValue & ");"



            Return strSQL

        End With
    End Function

    ''' <summary>
    ''' Builds the TblSpotRireki INSERT for one staged spot row; ShopID follows the same series rule
    ''' as the history inserts.
    ''' </summary>
    Private Function PF_ContractInsertSpot(ByVal intContractInx As Integer, ByVal intShopID As Integer) As String

        Dim objDB As New clsDB
        Dim strColumn As String
        Dim strValue As String
        Dim strSQL As String

        With p_usrContractSpotLog(intContractInx)

            strColumn = " ClientID,"
            strValue = .intClientID & ", "

            strColumn = strColumn & " HanbaitenID,"
            strValue = strValue & gintHanbaitenId & ", "

            strColumn = strColumn & " Syo_ID,"
            strValue = strValue & .intSyohinID & ", "

            strColumn = strColumn & " ContractID,"
            strValue = strValue & .intContractID & ", "

            strColumn = strColumn & " Price,"
            strValue = strValue & .decPrice & ", "

            strColumn = strColumn & " SpotAddDate,"
            ' SpotAddDate stores the staging time as culture-formatted text, while SpotYMD below
            ' stores the delivery day as a quoted YYYYMMDD number.
            strValue = strValue & "'" & .dteChangeTime & "', "

            strColumn = strColumn & " SpotYMD,"
            strValue = strValue & "'" & GF_DateToInt(.dteSpotYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "

            strColumn = strColumn & " SpotItemCnt,"
            strValue = strValue & .intItemCnt & ", "

            strColumn = strColumn & " SyohinRecordID,"
            strValue = strValue & "'" & .intRecordID & "', "

            strColumn = strColumn & " PCNAME,"
            strValue = strValue & "'" & My.Computer.Name & "', "

            strColumn = strColumn & " USERNAME,"
            strValue = strValue & "'" & Replace(gstrUserId, "'", "''") & "', "

            strColumn = strColumn & " ADDDATE"
            strValue = strValue & "'" & Now & "'"

        End With

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                strColumn = strColumn & ", ShopID"
                strValue = strValue & ", " & intShopID

            Else

                strColumn = strColumn & ", ShopID"
                strValue = strValue & ", 1"

            End If

        End If

        strSQL = "INSERT INTO TblSpotRireki (" & strColumn & ") VALUES (" & strValue & ");"

        Return strSQL


    End Function
    ''' <summary>
    ''' DELETE of every history row for one queued contract ID, scoped by the shop rule and the
    ''' dealer.
    ''' </summary>
    Private Function PF_ContractDelete(ByVal intContractInx As Integer, ByVal intShopID As Integer) As String

        Dim strSQL As String

        strSQL = "DELETE FROM TblContractRireki "
        strSQL += " WHERE ContractID =" & p_intDelContractID(intContractInx)

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                strSQL += " AND ShopID =" & intShopID

            Else

                strSQL += " AND ShopID =1"

            End If

        End If

        strSQL += " AND HanbaitenID =" & gintHanbaitenId

        Return strSQL

    End Function

    ''' <summary>
    ''' Builds one DELETE for all queued spot contract IDs as a comma-separated IN list. Example:
    ''' queued 7 and 9 give WHERE ContractID IN (7, 9). At least one ID must be queued.
    ''' </summary>
    Private Function PF_SpotContractDelete(ByVal intShopID As Integer) As String

        Dim strSQL As String
        Dim intLoopCnt As Integer

        strSQL = "DELETE FROM TblSpotRireki "

        strSQL += " WHERE ContractID IN ("

        For intLoopCnt = 0 To p_intDelSpotCnt - 1

            If intLoopCnt = CON_DAITYOU_ROCKZERO Then

                strSQL &= p_intDelSpotContractID(intLoopCnt)

            Else

                strSQL += ", " & p_intDelSpotContractID(intLoopCnt)

            End If


        Next

        strSQL += ") "

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                strSQL += " AND ShopID =" & intShopID

            Else

                strSQL += " AND ShopID =1"

            End If

        End If

        strSQL += " AND HanbaitenID =" & gintHanbaitenId

        Return strSQL

    End Function

    ''' <summary>
    ''' Loads a client's history newest first and turns each row into zero, one or two display
    ''' entries appended to p_usrViewRireki. Each row is read into two parallel arrays:
    ''' usrRirekiInfo holds the before values and the current product name, usrRirekiInfo2 the after
    ''' values and the previous product name. Failures opening or reading are swallowed, keeping
    ''' whatever rows were read.
    ''' </summary>
    Public Sub GS_ContractRirekiView(ByVal intClientID As Integer, ByVal intShopID As Integer)

        Dim objDRRirekiInfo As System.Data.Odbc.OdbcDataReader
        Dim strSQL As String
        Dim intRirekiCnt As Integer
        Dim intTblCnt As Integer
        Dim objDB As clsDB
        Dim usrRirekiInfo() As usrContractRireki = Nothing
        Dim usrRirekiInfo2() As usrContractRireki = Nothing

        objDB = New clsDB

        intTblCnt = 0

        objDRRirekiInfo = Nothing

        ' MstSyohin joins on the current product and record; MstSyohin2, a left join, on the
        ' previous ones, its name aliased PSyo_Name.
        strSQL = "SELECT TblContractRireki.*, "
        strSQL += " MstSyohin.Syo_Name, MstSyohin.Syo_NickName, MstSyohin.Syo_CD,"
        strSQL += " MstSyohin2.Syo_Name AS PSyo_Name "
        strSQL += " FROM ((TblContractRireki INNER JOIN MstSyohin"
        strSQL += " ON TblContractRireki.SyohinID = MstSyohin.Syo_ID"
        strSQL += " AND TblContractRireki.SyohinRecordID = MstSyohin.Syo_Record_ID"

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                If g_MltiBasedMasterFlg = True Then

                    strSQL += " AND TblContractRireki.ShopID = MstSyohin.Syo_ShopID"

                End If

            Else

                strSQL += " AND TblContractRireki.ShopID = MstSyohin.Syo_ShopID"


            End If
        End If

        strSQL += " AND TblContractRireki.HanbaitenID = MstSyohin.HanbaitenID)"

        strSQL += " LEFT JOIN MstSyohin AS MstSyohin2"
        strSQL += " ON TblContractRireki.PSyohinID = MstSyohin2.Syo_ID"
        strSQL += " AND TblContractRireki.PSyohinRecordID = MstSyohin2.Syo_Record_ID"

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                If g_MltiBasedMasterFlg = True Then

                    strSQL += " AND TblContractRireki.ShopID = MstSyohin2.Syo_ShopID"

                End If

            Else

                strSQL += " AND TblContractRireki.ShopID = MstSyohin2.Syo_ShopID"

            End If

        End If
        strSQL += " AND TblContractRireki.HanbaitenID = MstSyohin2.HanbaitenID)"
        strSQL += " WHERE ClientId = " & intClientID


        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                If g_MltiBasedMasterFlg = True Then

                    strSQL += " AND MstSyohin.Syo_ShopID = " & intShopID
                    strSQL += " AND MstSyohin2.Syo_ShopID = " & intShopID
                    strSQL += " AND TblContractRireki.ShopID = " & intShopID

                Else
                    strSQL += " AND MstSyohin.Syo_ShopID = 1"
                    strSQL += " AND MstSyohin2.Syo_ShopID = 1"

                    strSQL += " AND TblContractRireki.ShopID = " & intShopID

                End If

            Else

                strSQL += " AND MstSyohin.Syo_ShopID = 1"
                strSQL += " AND MstSyohin2.Syo_ShopID = 1"
                strSQL += " AND TblContractRireki.ShopID = 1"

            End If

        End If
        strSQL += " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        ' Keeps rows flagged LOGDATA_ADDNEW, LOGDATA_UPDATE and LOGDATA_DELDATA; NOTDATA and
        ' CHGDATA rows never appear in the view.
        strSQL += " AND AddNewFlg <= " & LOGDATA_DELDATA
        ' Newest change day first, ties broken by insert time, contract and RirekiID, all
        ' descending.
        strSQL += " ORDER BY ChangeDate DESC, TblContractRireki.ADDDATE DESC, TblContractRireki.ContractID DESC , RirekiID DESC "

        Try

            If Not objDB.GF_DBOpen = True Then
                Exit Try
            End If

            If Not objDB.GF_DBReader(strSQL, objDRRirekiInfo, CType(-1, CommandBehavior)) = True Then
                Exit Try
            End If

            Do While objDRRirekiInfo.Read <> False

                ' Both arrays grow together, so index intTblCnt pairs one row's before and after
                ' values.
                ReDim Preserve usrRirekiInfo(intTblCnt)

                ReDim Preserve usrRirekiInfo2(intTblCnt)

                With usrRirekiInfo(intTblCnt)

                    .intContractID = CType(GS_NullToIIf(objDRRirekiInfo.Item("ContractID"), CON_DAITYOU_ROCKZERO), Integer)
                    .dteChangeTime = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("ChangeDate"), CON_DAITYOU_ROCKZERO), Integer))
                    .strSyohinName = GS_NullToIIf(objDRRirekiInfo.Item("Syo_Name"), "")
                    .intAddNewFlg = CType(GS_NullToIIf(objDRRirekiInfo.Item("AddNewFlg"), CON_DAITYOU_ROCKZERO), Integer)

                    .intActionID = CType(GS_NullToIIf(objDRRirekiInfo.Item("ActionID"), CON_DAITYOU_ROCKZERO), Integer)

                    .strPattern = GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryTypeID"), "0")       'パターン
                    .strPatternData = GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryTypeData"), "")  'パターンデータ

                    .intMon = GS_NullToIIf(objDRRirekiInfo.Item("PMon"), CON_DAITYOU_ROCKZERO)
                    .intTue = GS_NullToIIf(objDRRirekiInfo.Item("PTue"), CON_DAITYOU_ROCKZERO)
                    .intWed = GS_NullToIIf(objDRRirekiInfo.Item("PWed"), CON_DAITYOU_ROCKZERO)
                    .intThu = GS_NullToIIf(objDRRirekiInfo.Item("PThu"), CON_DAITYOU_ROCKZERO)
                    .intFri = GS_NullToIIf(objDRRirekiInfo.Item("PFri"), CON_DAITYOU_ROCKZERO)
                    .intSat = GS_NullToIIf(objDRRirekiInfo.Item("PSat"), CON_DAITYOU_ROCKZERO)
                    .intSun = GS_NullToIIf(objDRRirekiInfo.Item("PSun"), CON_DAITYOU_ROCKZERO)

                    .decPrice = CType(GS_NullToIIf(objDRRirekiInfo.Item("PPrice"), CON_DAITYOU_ROCKZERO), Decimal)

                    .dteStartYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryStartYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteEndYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryEndYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteRestStartYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryStopStartYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteRestEndYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("PDeliveryStopEndYMD"), CON_DAITYOU_ROCKZERO), Integer))

                End With


                With usrRirekiInfo2(intTblCnt)

                    .intHolidayType = CType(GS_NullToIIf(objDRRirekiInfo.Item("HoliDayDeliveryTypeID"), CON_DAITYOU_ROCKZERO), Integer)
                    .strPattern = GS_NullToIIf(objDRRirekiInfo.Item("DeliveryTypeID"), "0")       'パターン
                    .strSyohinName = GS_NullToIIf(objDRRirekiInfo.Item("PSyo_Name"), "")
                    .intMon = GS_NullToIIf(objDRRirekiInfo.Item("Mon"), CON_DAITYOU_ROCKZERO)
                    .intTue = GS_NullToIIf(objDRRirekiInfo.Item("Tue"), CON_DAITYOU_ROCKZERO)
                    .intWed = GS_NullToIIf(objDRRirekiInfo.Item("Wed"), CON_DAITYOU_ROCKZERO)
                    .intThu = GS_NullToIIf(objDRRirekiInfo.Item("Thu"), CON_DAITYOU_ROCKZERO)
                    .intFri = GS_NullToIIf(objDRRirekiInfo.Item("Fri"), CON_DAITYOU_ROCKZERO)
                    .intSat = GS_NullToIIf(objDRRirekiInfo.Item("Sat"), CON_DAITYOU_ROCKZERO)
                    .intSun = GS_NullToIIf(objDRRirekiInfo.Item("Sun"), CON_DAITYOU_ROCKZERO)

                    .decPrice = CType(GS_NullToIIf(objDRRirekiInfo.Item("Price"), CON_DAITYOU_ROCKZERO), Decimal)

                    .dteStartYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("DeliveryStartYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteEndYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("DeliveryEndYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteRestStartYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("DeliveryStopStartYMD"), CON_DAITYOU_ROCKZERO), Integer))
                    .dteRestEndYMD = GF_IntToDate(CType(GS_NullToIIf(objDRRirekiInfo.Item("DeliveryStopEndYMD"), CON_DAITYOU_ROCKZERO), Integer))

                End With

                intTblCnt = intTblCnt + 1
            Loop

        Catch ex As Exception

        Finally
            objDB.GS_DRClose(objDRRirekiInfo)       '2013/01/16
            objDB.GS_DBClose()
        End Try

        ' Formatting pass: the action ID decides the text. Entries are added at p_intViewCnt, so
        ' an earlier load stays in front unless LogViewClear ran.
        For intRirekiCnt = CON_DAITYOU_ROCKZERO To intTblCnt - 1

            Select Case usrRirekiInfo(intRirekiCnt).intActionID


                Case CON_MNU_ADD_ITEM

                    ReDim Preserve p_usrViewRireki(p_intViewCnt)
                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    ' The change day becomes text through implicit Date-to-String conversion, so
                    ' its format follows the current culture.
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "

                    Try

                        p_usrViewRireki(p_intViewCnt).strDetail += " 配達方法："

                        ' Pattern codes 1 to 6 each append a fixed label, code 3 prefixed with the
                        ' pattern data; any other code appends nothing after the method label.
                        Select Case Val(usrRirekiInfo(intRirekiCnt).strPattern)

                            Case 1

                                p_usrViewRireki(p_intViewCnt).strDetail += "毎週"

                            Case 2

                                p_usrViewRireki(p_intViewCnt).strDetail += "隔週"

                            Case 3


                                p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).strPatternData & "週"

                            Case 4

                                p_usrViewRireki(p_intViewCnt).strDetail += "2週飛び"

                            Case 5

                                p_usrViewRireki(p_intViewCnt).strDetail += "3週飛び"

                            Case 6

                                p_usrViewRireki(p_intViewCnt).strDetail += "4週飛び"

                        End Select


                        p_usrViewRireki(p_intViewCnt).strDetail = p_usrViewRireki(p_intViewCnt).strDetail & "　祭休："

                        ' The holiday type comes from the after values; types 0 to 3 append a
                        ' label and other values append nothing.
                        Select Case usrRirekiInfo2(intRirekiCnt).intHolidayType

                            Case CON_DAITYOU_ROCKZERO

                                p_usrViewRireki(p_intViewCnt).strDetail += "通常配達"

                            Case 1

                                p_usrViewRireki(p_intViewCnt).strDetail += "祭休"

                            Case 2

                                p_usrViewRireki(p_intViewCnt).strDetail += "前倍"

                            Case 3

                                p_usrViewRireki(p_intViewCnt).strDetail += "後倍"

                        End Select

                        p_usrViewRireki(p_intViewCnt).strDetail += "　パターン："

                        ' Per-day counts Monday to Sunday, from the before values,
                        ' comma-separated.
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intMon & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intTue & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intWed & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intThu & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intFri & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intSat & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intSun & " "


                        p_usrViewRireki(p_intViewCnt).strDetail += "　単価：" & Format(usrRirekiInfo(intRirekiCnt).decPrice, "Currency")

                        p_usrViewRireki(p_intViewCnt).strDetail += " で新規登録"

                    Catch ex As Exception

                        ' A formatting error is swallowed; the entry keeps the text built so far
                        ' and is still counted below.
                        Err.Clear()

                    End Try

                    p_intViewCnt = p_intViewCnt + 1

                Case CON_MNU_REST_DELIVERY

                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteRestStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).dteRestEndYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " まで休み "
                    p_intViewCnt = p_intViewCnt + 1

                Case CON_MNU_STOP_ITEM

                    ReDim Preserve p_usrViewRireki(p_intViewCnt)
                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteEndYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " に終了"
                    p_intViewCnt = p_intViewCnt + 1

                Case CON_MNU_MULTIPLY_ITEM
                    ' A resume entry is added only when the before end date is set and later than
                    ' the fixed cutoff while the after end date is DateTime.MinValue.
                    If usrRirekiInfo(intRirekiCnt).dteEndYMD <> DateTime.MinValue And usrRirekiInfo(intRirekiCnt).dteEndYMD > CDate("01/01/01") And usrRirekiInfo2(intRirekiCnt).dteEndYMD = DateTime.MinValue Then

                        ReDim Preserve p_usrViewRireki(p_intViewCnt)

                        p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                        p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                        p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                        p_usrViewRireki(p_intViewCnt).strDetail += " から再開 "
                        p_intViewCnt = p_intViewCnt + 1
                    End If

                    ' A second, independent entry is added when any weekday count differs between
                    ' before and after, so one row can yield both entries or neither.
                    If usrRirekiInfo(intRirekiCnt).intMon <> usrRirekiInfo2(intRirekiCnt).intMon Or
                        usrRirekiInfo(intRirekiCnt).intTue <> usrRirekiInfo2(intRirekiCnt).intTue Or
                        usrRirekiInfo(intRirekiCnt).intWed <> usrRirekiInfo2(intRirekiCnt).intWed Or
                        usrRirekiInfo(intRirekiCnt).intThu <> usrRirekiInfo2(intRirekiCnt).intThu Or
                        usrRirekiInfo(intRirekiCnt).intFri <> usrRirekiInfo2(intRirekiCnt).intFri Or
                        usrRirekiInfo(intRirekiCnt).intSat <> usrRirekiInfo2(intRirekiCnt).intSat Or
                        usrRirekiInfo(intRirekiCnt).intSun <> usrRirekiInfo2(intRirekiCnt).intSun Then

                        ReDim Preserve p_usrViewRireki(p_intViewCnt)
                        p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                        p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime

                        p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                        p_usrViewRireki(p_intViewCnt).strDetail += " から "

                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intMon & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intTue & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intWed & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intThu & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intFri & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intSat & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).intSun & " "

                        p_usrViewRireki(p_intViewCnt).strDetail += " → "

                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intMon & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intTue & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intWed & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intThu & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intFri & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intSat & ", "
                        p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).intSun & " "

                        p_usrViewRireki(p_intViewCnt).strDetail += "にパターン変更"

                        p_intViewCnt = p_intViewCnt + 1

                    End If

                Case CON_MNU_CHANGE_ITEM
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)
                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    ' Reads as previous product name from the after array's PSyo_Name, then
                    ' current product name.
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo2(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDetail += " → "
                    p_usrViewRireki(p_intViewCnt).strDetail += usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDetail += " に商品切替"
                    p_intViewCnt = p_intViewCnt + 1

                ' VB cases do not fall through: spot additions add no entry, and the price text
                ' below belongs to CON_MNU_CHANGE_PRICE alone.
                Case CON_MNU_ADD_SPOT
                Case CON_MNU_CHANGE_PRICE
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo(intRirekiCnt).decPrice, "Currency")
                    p_usrViewRireki(p_intViewCnt).strDetail += " → "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).decPrice, "Currency")
                    p_usrViewRireki(p_intViewCnt).strDetail += " に金額変更"
                    p_intViewCnt = p_intViewCnt + 1

                Case CON_MNU_CHANGE_HOLIDAY
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "

                    Select Case usrRirekiInfo2(intRirekiCnt).intHolidayType

                        Case CON_DAITYOU_ROCKZERO

                            p_usrViewRireki(p_intViewCnt).strDetail += "通常配達"

                        Case 1

                            p_usrViewRireki(p_intViewCnt).strDetail += "祭休"

                        Case 2

                            p_usrViewRireki(p_intViewCnt).strDetail += "前倍"

                        Case 3

                            p_usrViewRireki(p_intViewCnt).strDetail += "後倍"

                    End Select

                    p_usrViewRireki(p_intViewCnt).strDetail += " に祭日休配変更"

                    p_intViewCnt = p_intViewCnt + 1

                ' Neither of these two actions adds an entry.
                Case CON_MNU_CHANGE_MULTIPLY_STAFF
                Case CON_MNU_CHANGE_COURSE
                    'Do Nothing
                Case CON_CHANGE_PRICE
                    ' Same before-to-after price text as the menu price change, with a different
                    ' closing label.
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo(intRirekiCnt).decPrice, "Currency")
                    p_usrViewRireki(p_intViewCnt).strDetail += " → "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).decPrice, "Currency")
                    p_usrViewRireki(p_intViewCnt).strDetail += " に一括単価変更"
                    p_intViewCnt = p_intViewCnt + 1

                Case CON_CHANGE_DELIVERY
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " に "
                    p_usrViewRireki(p_intViewCnt).strDetail += "コース組替"

                    p_intViewCnt = p_intViewCnt + 1
                Case CON_REST_DELIVERY
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteRestStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).dteRestEndYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " まで休配登録 "

                    p_intViewCnt = p_intViewCnt + 1
                ' Shows the stop range and the day its deliveries are doubled onto, all taken from
                ' the after values.
                Case CON_DOUBLE_DELIVERY
                    ReDim Preserve p_usrViewRireki(p_intViewCnt)

                    p_usrViewRireki(p_intViewCnt).strSyohinName = usrRirekiInfo(intRirekiCnt).strSyohinName
                    p_usrViewRireki(p_intViewCnt).strDateTime = usrRirekiInfo(intRirekiCnt).dteChangeTime
                    p_usrViewRireki(p_intViewCnt).strDetail = Format(usrRirekiInfo2(intRirekiCnt).dteRestStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " から "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).dteRestEndYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " までを "
                    p_usrViewRireki(p_intViewCnt).strDetail += Format(usrRirekiInfo2(intRirekiCnt).dteStartYMD, "yy/MM/dd")
                    p_usrViewRireki(p_intViewCnt).strDetail += " に倍配登録 "

                    p_intViewCnt = p_intViewCnt + 1

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Loads a client's spot history newest first into p_usrSpotView from index 0 and sets
    ''' p_intViewSpotCnt to the number of rows read. Unlike the change view it replaces the list
    ''' instead of appending; if no row is read the old array is kept but the count becomes 0.
    ''' </summary>
    Public Sub GS_ContractSpotLogView(ByVal intClientID As Integer, ByVal intShopID As Integer)

        Dim objDRRirekiInfo As System.Data.Odbc.OdbcDataReader
        Dim strSQL As String
        Dim intRirekiCnt As Integer
        Dim objDB As clsDB

        objDB = New clsDB

        intRirekiCnt = 0

        objDRRirekiInfo = Nothing

        strSQL = "SELECT TblSpotRireki.SpotAddDate, TblSpotRireki.Price, TblSpotRireki.Price, "
        strSQL += " TblSpotRireki.SpotYMD, TblSpotRireki.SpotItemCnt, "
        strSQL += " MstSyohin.Syo_Name, MstSyohin.Syo_CD,"
        strSQL += " TblSpotRireki.ContractID, "
        strSQL += " MstSyohin.Branch_CD"
        strSQL += " FROM TblSpotRireki INNER JOIN MstSyohin"
        strSQL += " ON TblSpotRireki.Syo_ID = MstSyohin.Syo_ID"
        strSQL += " AND TblSpotRireki.SyohinRecordID = MstSyohin.Syo_Record_ID"

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                If g_MltiBasedMasterFlg = True Then

                    strSQL += " AND TblSpotRireki.ShopID = MstSyohin.Syo_ShopID"

                End If

            Else

                strSQL += " AND TblSpotRireki.ShopID = MstSyohin.Syo_ShopID"


            End If

        End If

        strSQL += " AND TblSpotRireki.HanbaitenID = MstSyohin.HanbaitenID"

        strSQL += " WHERE ClientId = " & intClientID


        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                If g_MltiBasedMasterFlg = True Then

                    strSQL += " AND MstSyohin.Syo_ShopID = " & intShopID
                    strSQL += " AND TblSpotRireki.ShopID = " & intShopID

                Else

                    strSQL += " AND MstSyohin.Syo_ShopID = 1"
                    strSQL += " AND TblSpotRireki.ShopID = " & intShopID

                End If

            Else

                strSQL += " AND MstSyohin.Syo_ShopID = 1"
                strSQL += " AND TblSpotRireki.ShopID = 1"

            End If

        End If
        strSQL += " AND TblSpotRireki.HanbaitenID = " & gintHanbaitenId

        strSQL += " ORDER BY SpotAddDate DESC"

        Try

            If Not objDB.GF_DBOpen = True Then
                Exit Try
            End If
            If Not objDB.GF_DBReader(strSQL, objDRRirekiInfo, CType(-1, CommandBehavior)) = True Then
                Exit Try
            End If

            Do While objDRRirekiInfo.Read <> False

                ReDim Preserve p_usrSpotView(intRirekiCnt)

                With p_usrSpotView(intRirekiCnt)

                    ' ContractID is converted without a null check, so a null there raises inside
                    ' the Try and ends the load with the rows read so far.
                    .intContractID = CType(objDRRirekiInfo.Item("ContractID"), Integer)
                    .strDateTime = GS_NullToIIf(objDRRirekiInfo.Item("SpotAddDate"), Nothing)
                    .strSyohinName = GS_NullToIIf(objDRRirekiInfo.Item("Syo_Name"), "")
                    .strSyohinCD = GS_NullToIIf(objDRRirekiInfo.Item("Syo_CD"), "0")

                    .strSyohinEdaCD = GS_NullToIIf(objDRRirekiInfo.Item("Branch_CD"), "0")
                    .intPrice = GS_NullToIIf(objDRRirekiInfo.Item("Price"), CON_DAITYOU_ROCKZERO)
                    ' SpotYMD is stored as a YYYYMMDD number and turned back into a Date with
                    ' GF_IntToDate.
                    .dteSpotYMD = GF_IntToDate(GS_NullToIIf(objDRRirekiInfo.Item("SpotYMD"), CON_DAITYOU_ROCKZERO))
                    .intItemCnt = GS_NullToIIf(objDRRirekiInfo.Item("SpotItemCnt"), CON_DAITYOU_ROCKZERO)

                End With

                intRirekiCnt = intRirekiCnt + 1
            Loop

        Catch ex As Exception

        Finally '2013/01/16
            objDB.GS_DRClose(objDRRirekiInfo)
            objDB.GS_DBClose()
        End Try

        p_intViewSpotCnt = intRirekiCnt

    End Sub


    ''' <summary>
    ''' Queues a positive contract ID for the whole-history DELETE on save, then removes the first
    ''' staged pair whose before row has that contract ID and shifts later pairs down one place.
    ''' Only one pair goes per call, and handles move with their rows so PF_GetContractRirekiInx
    ''' still finds them. Errors during the removal are ignored.
    ''' </summary>
    Public Sub DeleteContract(ByVal intContractID As Integer)

        Dim intLoopCnt As Integer
        Dim intInx As Integer

        ' A zero or negative ID is not queued, but the staged-row removal below still runs for it.
        If intContractID > 0 Then

            ReDim Preserve p_intDelContractID(p_intDelDataCnt)
            p_intDelContractID(p_intDelDataCnt) = intContractID
            p_intDelDataCnt += 1

        End If

        Try

            intInx = -1

            For intLoopCnt = CON_DAITYOU_ROCKZERO To p_intDataCnt - 1

                If p_usrContractRireki(intLoopCnt).intContractID = intContractID Then
                    intInx = intLoopCnt
                    Exit For

                End If
            Next

            If intInx = -1 Then
                Exit Sub
            End If

            ' Clearing and shifting both arrays in the same loop keeps them aligned index for
            ' index.
            p_usrContractRireki(intInx) = Nothing
            p_usrContractUpdate(intInx) = Nothing

            For intLoopCnt = intInx + 1 To p_intDataCnt - 1

                p_usrContractRireki(intLoopCnt - 1) = p_usrContractRireki(intLoopCnt)
                p_usrContractRireki(intLoopCnt) = Nothing

                p_usrContractUpdate(intLoopCnt - 1) = p_usrContractUpdate(intLoopCnt)
                p_usrContractUpdate(intLoopCnt) = Nothing

            Next

            ' ReDim Preserve takes an upper bound, so the arrays keep one slot past the new count;
            ' GS_BeforeContractLog grows them the same way. Example: removing index 1 of 4 moves 2
            ' to 1 and 3 to 2, and the count becomes 3.
            p_intDataCnt = p_intDataCnt - 1

            ReDim Preserve p_usrContractRireki(p_intDataCnt)
            ReDim Preserve p_usrContractUpdate(p_intDataCnt)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Queues a positive contract ID for spot-history deletion on save; zero or negative IDs are
    ''' ignored.
    ''' </summary>
    Public Sub GS_DelSpotContract(ByVal intContractID As Integer)

        If intContractID > 0 Then

            ReDim Preserve p_intDelSpotContractID(p_intDelSpotCnt)
            p_intDelSpotContractID(p_intDelSpotCnt) = intContractID
            p_intDelSpotCnt += 1

        End If

    End Sub

    ''' <summary>
    ''' Loads the client's contract IDs in ascending order, then each contract's history rows
    ''' through PS_GetSelectDayDate. Afterwards p_intContractInx points at the last contract loaded,
    ''' so callers pick a contract with GS_SetRirekiInx before using the lookups. A client with no
    ''' contracts returns early and leaves p_usrDailyContract as it was.
    ''' </summary>
    Public Sub GS_GetContractDailyData(ByVal intClientID As Integer, ByVal intShopID As Integer, Optional ByVal dteFirstDate As DateTime = Nothing)

        Dim objDB As New clsDB
        Dim strSQL As String

        Dim objDRContract As System.Data.Odbc.OdbcDataReader

        Dim intLoopInx As Integer

        intLoopInx = CON_DAITYOU_ROCKZERO

        objDRContract = Nothing

        strSQL = " SELECT ContractID "
        strSQL += " FROM TblContract "
        strSQL += " WHERE ClientID = " & intClientID

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then
                strSQL += " AND ShopID = " & intShopID
            Else
                strSQL += " AND ShopID = 1"
            End If

        End If

        strSQL += " AND HanbaitenID = " & gintHanbaitenId
        strSQL += " ORDER BY ContractID "


        Try

            If Not objDB.GF_DBOpen = True Then
            Else
                If Not objDB.GF_DBReader(strSQL, objDRContract, CType(-1, CommandBehavior)) = True Then
                Else

                    If objDRContract.HasRows = False Then
                        objDB.GS_DRClose(objDRContract)
                        objDB.GS_DBClose()
                        Exit Sub
                    End If


                    intLoopInx = CON_DAITYOU_ROCKZERO

                    Do While objDRContract.Read <> False

                        ReDim Preserve p_usrDailyContract(intLoopInx)

                        p_usrDailyContract(intLoopInx).intContractID = CType(objDRContract.Item("ContractID"), Integer)

                        intLoopInx += 1

                    Loop

                End If
            End If

        Catch ex As Exception
            objDB.GS_DRClose(objDRContract)
            objDB.GS_DBClose()
            Exit Sub

        Finally
            objDB.GS_DRClose(objDRContract)
            objDB.GS_DBClose()
        End Try

        ' Still Nothing when the query failed or returned no rows, so the per-contract load is
        ' skipped.
        If p_usrDailyContract Is Nothing Then
            Exit Sub
        End If

        For intLoopInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract.Length - 1

            PS_GetSelectDayDate(p_usrDailyContract(intLoopInx).intContractID, intShopID)

        Next

    End Sub
    ''' <summary>
    ''' Discards the day-lookup data; the lookups and GS_SetRirekiInx fail until
    ''' GS_GetContractDailyData runs again.
    ''' </summary>
    Public Sub GS_ContractDailyDate_Clear()


        p_intContractInx = CON_DAITYOU_ROCKZERO
        p_intDailyInx = CON_DAITYOU_ROCKZERO

        Erase p_usrDailyContract

    End Sub

    ''' <summary>
    ''' Reads every history row of one contract, ordered by RirekiID then ADDDATE, into that
    ''' contract's tblRirekiInfo. The lookups rely on this order because in each of them a later
    ''' qualifying row overwrites an earlier result. Nulls become 0; a contract with no rows keeps
    ''' tblRirekiInfo as Nothing, and the lookups then fail on its Length.
    ''' </summary>
    Private Sub PS_GetSelectDayDate(ByVal intContractID As Integer, ByVal intShopID As Integer)

        Dim objDB As New clsDB
        Dim strSQL As String

        Dim objDRContract As System.Data.Odbc.OdbcDataReader

        Dim intLoopInx As Integer

        objDRContract = Nothing

        ' Positions p_intContractInx on this contract, which the ReDim below writes through; it
        ' throws when the ID was not loaded.
        GS_SetRirekiInx(intContractID)


        strSQL = " SELECT "
        strSQL += " AddNewFlg, "
        strSQL += " ActionID, "
        strSQL += " RirekiID, "
        strSQL += " TblContractRireki.PPrice, "
        strSQL += " TblContractRireki.Price, "
        strSQL += " TblContractRireki.PMon, "
        strSQL += " TblContractRireki.PTue, "
        strSQL += " TblContractRireki.PWed, "
        strSQL += " TblContractRireki.PThu, "
        strSQL += " TblContractRireki.PFri, "
        strSQL += " TblContractRireki.PSat, "
        strSQL += " TblContractRireki.PSun, "
        strSQL += " TblContractRireki.Mon, "
        strSQL += " TblContractRireki.Tue, "
        strSQL += " TblContractRireki.Wed, "
        strSQL += " TblContractRireki.Thu, "
        strSQL += " TblContractRireki.Fri, "
        strSQL += " TblContractRireki.Sat, "
        strSQL += " TblContractRireki.Sun, "
        strSQL += " TblContractRireki.PDeliveryTypeID, "
        strSQL += " TblContractRireki.PDeliveryTypeData, "
        strSQL += " TblContractRireki.DeliveryTypeID, "
        strSQL += " TblContractRireki.DeliveryTypeData, "
        strSQL += " TblContractRireki.PHoliDayDeliveryTypeID, "
        strSQL += " TblContractRireki.HoliDayDeliveryTypeID, "
        strSQL += " TblContractRireki.DeliveryStopStartYMD, "
        strSQL += " TblContractRireki.DeliveryStopEndYMD, "
        strSQL += " TblContractRireki.PDeliveryEndYMD, "
        strSQL += " TblContractRireki.DeliveryEndYMD, "
        strSQL += " TblContractRireki.PDeliveryStartYMD, "
        strSQL += " TblContractRireki.DeliveryStartYMD, "
        strSQL += " TblContractRireki.PDeliveryStopEndYMD "
        strSQL += " FROM TblContractRireki "

        strSQL += " WHERE  TblContractRireki.ContractID = " & intContractID

        If gstrVersionSeries = "1.6" Then

            If g_MltiBasedFlg = True Then

                strSQL += " AND TblContractRireki.ShopID = " & intShopID

            Else

                strSQL += " AND TblContractRireki.ShopID = 1"

            End If

        End If

        strSQL += " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        strSQL += " ORDER BY TblContractRireki.RirekiID, ADDDATE "

        If Not objDB.GF_DBOpen = True Then
            objDB.GS_DBClose()
            Exit Sub
        End If

        Try

            If Not objDB.GF_DBReader(strSQL, objDRContract, CType(-1, CommandBehavior)) = True Then
                objDB.GS_DRClose(objDRContract)
                objDB.GS_DBClose()
                Exit Sub
            End If

            If objDRContract.HasRows = False Then

                objDB.GS_DRClose(objDRContract)
                objDB.GS_DBClose()

                Exit Sub

            End If

            intLoopInx = CON_DAITYOU_ROCKZERO

            Do While objDRContract.Read <> False

                ' Grows the selected contract's row array by one slot per row read.
                ReDim Preserve p_usrDailyContract(p_intContractInx).tblRirekiInfo(intLoopInx)

                With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intLoopInx)
                    .intAddNewFlg = CType(GS_NullToIIf(objDRContract.Item("AddNewFlg"), CON_DAITYOU_ROCKZERO), Integer)
                    .intActionID = CType(GS_NullToIIf(objDRContract.Item("ActionID"), CON_DAITYOU_ROCKZERO), Integer)
                    .intRirekiID = CType(GS_NullToIIf(objDRContract.Item("RirekiID"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPPrice = CType(GS_NullToIIf(objDRContract.Item("PPrice"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPrice = CType(GS_NullToIIf(objDRContract.Item("Price"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPMon = GS_NullToIIf(objDRContract.Item("PMon"), CON_DAITYOU_ROCKZERO)
                    .intPTue = GS_NullToIIf(objDRContract.Item("PTue"), CON_DAITYOU_ROCKZERO)
                    .intPWed = GS_NullToIIf(objDRContract.Item("PWed"), CON_DAITYOU_ROCKZERO)
                    .intPThu = GS_NullToIIf(objDRContract.Item("PThu"), CON_DAITYOU_ROCKZERO)
                    .intPFri = GS_NullToIIf(objDRContract.Item("PFri"), CON_DAITYOU_ROCKZERO)
                    .intPSat = GS_NullToIIf(objDRContract.Item("PSat"), CON_DAITYOU_ROCKZERO)
                    .intPSun = GS_NullToIIf(objDRContract.Item("PSun"), CON_DAITYOU_ROCKZERO)
                    .intMon = GS_NullToIIf(objDRContract.Item("Mon"), CON_DAITYOU_ROCKZERO)
                    .intTue = GS_NullToIIf(objDRContract.Item("Tue"), CON_DAITYOU_ROCKZERO)
                    .intWed = GS_NullToIIf(objDRContract.Item("Wed"), CON_DAITYOU_ROCKZERO)
                    .intThu = GS_NullToIIf(objDRContract.Item("Thu"), CON_DAITYOU_ROCKZERO)
                    .intFri = GS_NullToIIf(objDRContract.Item("Fri"), CON_DAITYOU_ROCKZERO)
                    .intSat = GS_NullToIIf(objDRContract.Item("Sat"), CON_DAITYOU_ROCKZERO)
                    .intSun = GS_NullToIIf(objDRContract.Item("Sun"), CON_DAITYOU_ROCKZERO)
                    .intPDeliveryTypeID = CType(GS_NullToIIf(objDRContract.Item("PDeliveryTypeID"), CON_DAITYOU_ROCKZERO), Integer)
                    ' A null pattern data becomes the text "0" through conversion of the numeric
                    ' default.
                    .strPDeliveryTypeData = CType(GS_NullToIIf(objDRContract.Item("PDeliveryTypeData"), CON_DAITYOU_ROCKZERO), String)
                    .intDeliveryTypeID = CType(GS_NullToIIf(objDRContract.Item("DeliveryTypeID"), CON_DAITYOU_ROCKZERO), Integer)
                    .strDeliveryTypeData = CType(GS_NullToIIf(objDRContract.Item("DeliveryTypeData"), CON_DAITYOU_ROCKZERO), String)
                    .intPHolidayDeliveryTypeID = CType(GS_NullToIIf(objDRContract.Item("PHolidayDeliveryTypeID"), CON_DAITYOU_ROCKZERO), Integer)
                    .intHolidayDeliveryTypeID = CType(GS_NullToIIf(objDRContract.Item("HolidayDeliveryTypeID"), CON_DAITYOU_ROCKZERO), Integer)
                    .intDeliveryStopStartYMD = CType(GS_NullToIIf(objDRContract.Item("DeliveryStopStartYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intDeliveryStopEndYMD = CType(GS_NullToIIf(objDRContract.Item("DeliveryStopEndYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPDeliveryEndYMD = CType(GS_NullToIIf(objDRContract.Item("PDeliveryEndYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intDeliveryEndYMD = CType(GS_NullToIIf(objDRContract.Item("DeliveryEndYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPDeliveryStartYMD = CType(GS_NullToIIf(objDRContract.Item("PDeliveryStartYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intDeliveryStartYMD = CType(GS_NullToIIf(objDRContract.Item("DeliveryStartYMD"), CON_DAITYOU_ROCKZERO), Integer)
                    .intPDeliveryStopEndYMD = GS_NullToIIf(objDRContract.Item("PDeliveryStopEndYMD"), CON_DAITYOU_ROCKZERO)

                End With


                intLoopInx += 1

            Loop

        Catch ex As Exception
            Err.Clear()
        Finally
            objDB.GS_DRClose(objDRContract)
            objDB.GS_DBClose()
        End Try
    End Sub

    ''' <summary>
    ''' Selects by contract ID which loaded contract the day lookups read; throws
    ''' ArgumentOutOfRangeException when the ID was not loaded.
    ''' </summary>
    Public Sub GS_SetRirekiInx(ByVal intContractID As Integer)
        Dim intSearchInx As Integer

        For intSearchInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract.Length - 1

            If p_usrDailyContract(intSearchInx).intContractID = intContractID Then
                p_intContractInx = intSearchInx
                Exit Sub
            End If
        Next

        Throw New ArgumentOutOfRangeException

    End Sub
    ''' <summary>
    ''' Unit price in effect on intSelectDay, a YYYYMMDD number, for the selected contract,
    ''' replaying add-item, menu price-change, item-change and bulk price rows in RirekiID order.
    ''' Each qualifying row overwrites the result, so the last one wins, and 0 is returned when none
    ''' applies. intRirekiID excludes older rows from the general branch but not add-item or
    ''' item-change rows.
    ''' </summary>
    Public Function GF_GetRirekiPrice(ByVal intSelectDay As Integer, Optional ByVal intRirekiID As Integer = CON_DAITYOU_ROCKZERO) As Integer

        Dim intInx As Integer
        Dim intReturnPrice As Integer = CON_DAITYOU_ROCKZERO

        ' Rows of any other action are skipped.
        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_PRICE And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_CHANGE_PRICE Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                ' Add-item row, new or later re-marked deleted. If the start was moved earlier,
                ' the new start alone splits the before and after prices; otherwise days before
                ' the previous start leave the result alone. Example: previous start 10 and start
                ' 20 give PPrice for day 15, Price for day 25 and nothing from this row for day 5.
                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                        If intSelectDay < .intDeliveryStartYMD Then
                            intReturnPrice = .intPPrice
                        ElseIf intSelectDay >= .intDeliveryStartYMD Then
                            intReturnPrice = .intPrice
                        End If
                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                        intReturnPrice = .intPPrice
                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                        intReturnPrice = .intPrice
                    End If

                Else

                    ' An item-change row sets the new price from its start day on and leaves
                    ' earlier days as they were.
                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then
                            intReturnPrice = .intPrice
                        End If

                    ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                        ' When the new start is later than a set end day, the row is skipped if
                        ' the previous start is after PDeliveryStopEndYMD, and otherwise supplies
                        ' the previous price for every day.
                        If .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                            If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                                Continue For

                            Else

                                intReturnPrice = .intPPrice

                            End If

                        Else

                            If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                                ' Rows re-marked LOGDATA_DELDATA whose start lies after a set
                                ' PDeliveryStopEndYMD are skipped; GS_ContractRireki writes that
                                ' field when it re-marks rows.
                                If (.intDeliveryStartYMD > .intPDeliveryStopEndYMD And .intPDeliveryStopEndYMD <> CON_DAITYOU_ROCKZERO) And .intAddNewFlg = LOGDATA_DELDATA Then

                                    Continue For

                                Else


                                    If intSelectDay < .intDeliveryStartYMD Then
                                        intReturnPrice = .intPPrice
                                    ElseIf intSelectDay >= .intDeliveryStartYMD Then
                                        intReturnPrice = .intPrice
                                    End If

                                End If

                            Else

                                If (.intDeliveryStartYMD > .intPDeliveryStopEndYMD And .intPDeliveryStopEndYMD <> CON_DAITYOU_ROCKZERO) And .intAddNewFlg = LOGDATA_DELDATA Then

                                    Continue For

                                Else
                                    If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                                        intReturnPrice = .intPPrice
                                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                                        intReturnPrice = .intPrice
                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End With


        Next

        Return intReturnPrice

    End Function

    ''' <summary>
    ''' Holiday delivery type on intSelectDay from add-item, pattern, item-change and holiday-change
    ''' rows, with the same branch rules as GF_GetRirekiPrice except that no row is skipped for
    ''' being re-marked deleted after a stop; 0 when nothing applies.
    ''' </summary>
    Public Function GF_GetRirekiHolidayType(ByVal intSelectDay As Integer, Optional ByVal intRirekiID As Integer = CON_DAITYOU_ROCKZERO) As Integer

        Dim intInx As Integer
        Dim intReturnHolidayType As Integer = CON_DAITYOU_ROCKZERO

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_HOLIDAY Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                        If intSelectDay < .intDeliveryStartYMD Then
                            intReturnHolidayType = .intPHolidayDeliveryTypeID
                        ElseIf intSelectDay >= .intDeliveryStartYMD Then
                            intReturnHolidayType = .intHolidayDeliveryTypeID
                        End If

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                        intReturnHolidayType = .intPHolidayDeliveryTypeID
                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                        intReturnHolidayType = .intHolidayDeliveryTypeID
                    End If

                Else

                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then
                            intReturnHolidayType = .intHolidayDeliveryTypeID
                        End If

                    ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                        If .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                            If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                                Continue For

                            Else

                                intReturnHolidayType = .intPHolidayDeliveryTypeID

                            End If

                        Else

                            If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                                If intSelectDay < .intDeliveryStartYMD Then
                                    intReturnHolidayType = .intPHolidayDeliveryTypeID
                                ElseIf intSelectDay >= .intDeliveryStartYMD Then
                                    intReturnHolidayType = .intHolidayDeliveryTypeID
                                End If

                            Else
                                If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                                    intReturnHolidayType = .intPHolidayDeliveryTypeID
                                ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                                    intReturnHolidayType = .intHolidayDeliveryTypeID
                                End If
                            End If

                        End If

                    End If

                End If

            End With

        Next

        Return intReturnHolidayType

    End Function

    ''' <summary>
    ''' Delivery pattern code on intSelectDay from add-item, pattern and item-change rows, under the
    ''' same rules as GF_GetRirekiHolidayType; 0 when nothing applies.
    ''' </summary>
    Public Function GF_GetRirekiDeliveryType(ByVal intSelectDay As Integer, Optional ByVal intRirekiID As Integer = CON_DAITYOU_ROCKZERO) As Integer

        Dim intInx As Integer
        Dim intDeliveryType As Integer = CON_DAITYOU_ROCKZERO

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then
                        If intSelectDay < .intDeliveryStartYMD Then
                            intDeliveryType = .intPDeliveryTypeID
                        ElseIf intSelectDay >= .intDeliveryStartYMD Then
                            intDeliveryType = .intDeliveryTypeID
                        End If

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                        intDeliveryType = .intPDeliveryTypeID
                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                        intDeliveryType = .intDeliveryTypeID
                    End If


                Else

                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then
                            intDeliveryType = .intDeliveryTypeID
                        End If

                    ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                        If .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                            If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                                Continue For

                            Else
                                intDeliveryType = .intPDeliveryTypeID
                            End If

                        Else

                            If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                                If intSelectDay < .intDeliveryStartYMD Then
                                    intDeliveryType = .intPDeliveryTypeID
                                ElseIf intSelectDay >= .intDeliveryStartYMD Then
                                    intDeliveryType = .intDeliveryTypeID
                                End If

                            Else

                                If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                                    intDeliveryType = .intPDeliveryTypeID
                                ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                                    intDeliveryType = .intDeliveryTypeID
                                End If

                            End If

                        End If

                    End If

                End If

            End With

        Next

        Return intDeliveryType

    End Function

    ''' <summary>
    ''' Pattern data text for intSelectDay, from the same rows and rules as
    ''' GF_GetRirekiDeliveryType; starting at "0" means a day with no applicable row returns "0".
    ''' </summary>
    Public Function GF_GetRirekiDeliveryTypeData(ByVal intSelectDay As Integer, Optional ByVal intRirekiID As Integer = CON_DAITYOU_ROCKZERO) As String

        Dim intInx As Integer
        Dim strDeliveryTypeData As String = "0"

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                        If intSelectDay < .intDeliveryStartYMD Then
                            strDeliveryTypeData = .strPDeliveryTypeData
                        ElseIf intSelectDay >= .intDeliveryStartYMD Then
                            strDeliveryTypeData = .strDeliveryTypeData
                        End If

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                        strDeliveryTypeData = .strPDeliveryTypeData
                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                        strDeliveryTypeData = .strDeliveryTypeData
                    End If

                Else

                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then
                            strDeliveryTypeData = .strDeliveryTypeData
                        End If

                    ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                        If .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                            If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                                Continue For

                            Else
                                strDeliveryTypeData = .strPDeliveryTypeData
                            End If

                        Else

                            If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                                If intSelectDay < .intDeliveryStartYMD Then
                                    strDeliveryTypeData = .strPDeliveryTypeData
                                ElseIf intSelectDay >= .intDeliveryStartYMD Then
                                    strDeliveryTypeData = .strDeliveryTypeData
                                End If

                            Else

                                If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                                    strDeliveryTypeData = .strPDeliveryTypeData
                                ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then
                                    strDeliveryTypeData = .strDeliveryTypeData
                                End If

                            End If

                        End If

                    End If

                End If
            End With

        Next

        Return strDeliveryTypeData

    End Function

    ''' <summary>
    ''' Quantity for intSelectDay's weekday, replaying add-item, pattern, item-change and
    ''' course-change rows and taking the before or after per-day count by the same date rules as
    ''' the other lookups. There is no RirekiID argument, so the general branch considers every row;
    ''' 0 when nothing applies.
    ''' </summary>
    Public Function GF_GetRirekiItemCnt(ByVal intSelectDay As Integer) As Integer

        Dim intInx As Integer
        Dim intCnt As Integer

        For intInx = 0 To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
                p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
                p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM And
                p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_CHANGE_DELIVERY Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And
                    (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                        If intSelectDay < .intDeliveryStartYMD Then

                            ' Weekday with Sunday first gives 1 to 7 as in the week enum. Example:
                            ' a Wednesday gives 4, so PWed is taken.
                            Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                Case week.Mon       'CASE 2
                                    intCnt = .intPMon

                                Case week.Tue       'CASE 3
                                    intCnt = .intPTue

                                Case week.Wed       'CASE 4
                                    intCnt = .intPWed

                                Case week.Thu       'CASE 5
                                    intCnt = .intPThu

                                Case week.Fri       'CASE 6
                                    intCnt = .intPFri

                                Case week.Sat       'CASE 7
                                    intCnt = .intPSat

                                Case week.Sun       'CASE 1
                                    intCnt = .intPSun

                            End Select

                        ElseIf intSelectDay >= .intDeliveryStartYMD Then

                            Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                Case week.Mon       'CASE 2
                                    intCnt = .intMon

                                Case week.Tue       'CASE 3
                                    intCnt = .intTue

                                Case week.Wed       'CASE 4
                                    intCnt = .intWed

                                Case week.Thu       'CASE 5
                                    intCnt = .intThu

                                Case week.Fri       'CASE 6
                                    intCnt = .intFri

                                Case week.Sat       'CASE 7
                                    intCnt = .intSat

                                Case week.Sun       'CASE 1
                                    intCnt = .intSun

                            End Select

                        End If

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then

                        Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                            Case week.Mon       'CASE 2
                                intCnt = .intPMon

                            Case week.Tue       'CASE 3
                                intCnt = .intPTue

                            Case week.Wed       'CASE 4
                                intCnt = .intPWed

                            Case week.Thu       'CASE 5
                                intCnt = .intPThu

                            Case week.Fri       'CASE 6
                                intCnt = .intPFri

                            Case week.Sat       'CASE 7
                                intCnt = .intPSat

                            Case week.Sun       'CASE 1
                                intCnt = .intPSun

                        End Select

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then

                        Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                            Case week.Mon       'CASE 2
                                intCnt = .intMon

                            Case week.Tue       'CASE 3
                                intCnt = .intTue

                            Case week.Wed       'CASE 4
                                intCnt = .intWed

                            Case week.Thu       'CASE 5
                                intCnt = .intThu

                            Case week.Fri       'CASE 6
                                intCnt = .intFri

                            Case week.Sat       'CASE 7
                                intCnt = .intSat

                            Case week.Sun       'CASE 1
                                intCnt = .intSun

                        End Select

                    End If


                Else

                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And
                        (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then

                            Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                Case week.Mon       'CASE 2
                                    intCnt = .intMon

                                Case week.Tue       'CASE 3
                                    intCnt = .intTue

                                Case week.Wed       'CASE 4
                                    intCnt = .intWed

                                Case week.Thu       'CASE 5
                                    intCnt = .intThu

                                Case week.Fri       'CASE 6
                                    intCnt = .intFri

                                Case week.Sat       'CASE 7
                                    intCnt = .intSat

                                Case week.Sun       'CASE 1
                                    intCnt = .intSun

                            End Select

                        End If

                    ' No RirekiID check precedes this branch, so every row of these actions that
                    ' is not an item-change update reaches it.
                    ElseIf .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                        If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                            Continue For

                        Else

                            Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                Case week.Mon       'CASE 2
                                    intCnt = .intPMon

                                Case week.Tue       'CASE 3
                                    intCnt = .intPTue

                                Case week.Wed       'CASE 4
                                    intCnt = .intPWed

                                Case week.Thu       'CASE 5
                                    intCnt = .intPThu

                                Case week.Fri       'CASE 6
                                    intCnt = .intPFri

                                Case week.Sat       'CASE 7
                                    intCnt = .intPSat

                                Case week.Sun       'CASE 1
                                    intCnt = .intPSun

                            End Select

                        End If

                    Else

                        If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                            If intSelectDay < .intDeliveryStartYMD Then

                                Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                    Case week.Mon       'CASE 2
                                        intCnt = .intPMon

                                    Case week.Tue       'CASE 3
                                        intCnt = .intPTue

                                    Case week.Wed       'CASE 4
                                        intCnt = .intPWed

                                    Case week.Thu       'CASE 5
                                        intCnt = .intPThu

                                    Case week.Fri       'CASE 6
                                        intCnt = .intPFri

                                    Case week.Sat       'CASE 7
                                        intCnt = .intPSat

                                    Case week.Sun       'CASE 1
                                        intCnt = .intPSun

                                End Select

                            ElseIf intSelectDay >= .intDeliveryStartYMD Then

                                Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                    Case week.Mon       'CASE 2
                                        intCnt = .intMon

                                    Case week.Tue       'CASE 3
                                        intCnt = .intTue

                                    Case week.Wed       'CASE 4
                                        intCnt = .intWed

                                    Case week.Thu       'CASE 5
                                        intCnt = .intThu

                                    Case week.Fri       'CASE 6
                                        intCnt = .intFri

                                    Case week.Sat       'CASE 7
                                        intCnt = .intSat

                                    Case week.Sun       'CASE 1
                                        intCnt = .intSun

                                End Select

                            End If

                        Else

                            If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then

                                Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                    Case week.Mon       'CASE 2
                                        intCnt = .intPMon

                                    Case week.Tue       'CASE 3
                                        intCnt = .intPTue

                                    Case week.Wed       'CASE 4
                                        intCnt = .intPWed

                                    Case week.Thu       'CASE 5
                                        intCnt = .intPThu

                                    Case week.Fri       'CASE 6
                                        intCnt = .intPFri

                                    Case week.Sat       'CASE 7
                                        intCnt = .intPSat

                                    Case week.Sun       'CASE 1
                                        intCnt = .intPSun

                                End Select

                            ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then

                                Select Case Weekday(GF_IntToDate(intSelectDay), FirstDayOfWeek.Sunday)

                                    Case week.Mon       'CASE 2
                                        intCnt = .intMon

                                    Case week.Tue       'CASE 3
                                        intCnt = .intTue

                                    Case week.Wed       'CASE 4
                                        intCnt = .intWed

                                    Case week.Thu       'CASE 5
                                        intCnt = .intThu

                                    Case week.Fri       'CASE 6
                                        intCnt = .intFri

                                    Case week.Sat       'CASE 7
                                        intCnt = .intSat

                                    Case week.Sun       'CASE 1
                                        intCnt = .intSun

                                End Select

                            End If

                        End If

                    End If

                End If

            End With

        Next

        Return intCnt

    End Function
    ''' <summary>
    ''' Returns all seven per-day counts for intSelectDay through the ByRef arguments. They are
    ''' written only when a row applies, so callers get back their own values when nothing matches;
    ''' rows older than intRirekiID are ignored in the general branch.
    ''' </summary>
    Public Sub GS_GetRirekiItemCnt(ByVal intSelectDay As Integer, ByVal intRirekiID As Integer, ByRef intMon As Integer, ByRef intTue As Integer, ByRef intWed As Integer, ByRef intThu As Integer, ByRef intFri As Integer, ByRef intSat As Integer, ByRef intSun As Integer)

        Dim intInx As Integer


        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM And
              p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
               p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM And
              p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_CHANGE_DELIVERY Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (.intAddNewFlg = LOGDATA_ADDNEW Or .intAddNewFlg = LOGDATA_DELDATA) Then

                    If .intPDeliveryStartYMD > .intDeliveryStartYMD Then
                        If intSelectDay < .intDeliveryStartYMD Then

                            intMon = .intPMon
                            intTue = .intPTue
                            intWed = .intPWed
                            intThu = .intPThu
                            intFri = .intPFri
                            intSat = .intPSat
                            intSun = .intPSun

                        ElseIf intSelectDay >= .intDeliveryStartYMD Then

                            intMon = .intMon
                            intTue = .intTue
                            intWed = .intWed
                            intThu = .intThu
                            intFri = .intFri
                            intSat = .intSat
                            intSun = .intSun

                        End If

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then

                        intMon = .intPMon
                        intTue = .intPTue
                        intWed = .intPWed
                        intThu = .intPThu
                        intFri = .intPFri
                        intSat = .intPSat
                        intSun = .intPSun

                    ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then

                        intMon = .intMon
                        intTue = .intTue
                        intWed = .intWed
                        intThu = .intThu
                        intFri = .intFri
                        intSat = .intSat
                        intSun = .intSun

                    End If

                Else

                    If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (.intAddNewFlg = LOGDATA_UPDATE Or .intAddNewFlg = LOGDATA_DELDATA) Then

                        If intSelectDay >= .intDeliveryStartYMD Then

                            intMon = .intMon
                            intTue = .intTue
                            intWed = .intWed
                            intThu = .intThu
                            intFri = .intFri
                            intSat = .intSat
                            intSun = .intSun

                        End If

                    ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                        If .intDeliveryStartYMD > .intDeliveryEndYMD And .intDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                            If .intPDeliveryStartYMD > .intPDeliveryStopEndYMD Then

                                Continue For

                            Else

                                intMon = .intPMon
                                intTue = .intPTue
                                intWed = .intPWed
                                intThu = .intPThu
                                intFri = .intPFri
                                intSat = .intPSat
                                intSun = .intPSun

                            End If

                        Else

                            If .intPDeliveryStartYMD > .intDeliveryStartYMD Then

                                If intSelectDay < .intDeliveryStartYMD Then

                                    intMon = .intPMon
                                    intTue = .intPTue
                                    intWed = .intPWed
                                    intThu = .intPThu
                                    intFri = .intPFri
                                    intSat = .intPSat
                                    intSun = .intPSun

                                ElseIf intSelectDay >= .intDeliveryStartYMD Then

                                    intMon = .intMon
                                    intTue = .intTue
                                    intWed = .intWed
                                    intThu = .intThu
                                    intFri = .intFri
                                    intSat = .intSat
                                    intSun = .intSun

                                End If

                            Else

                                If .intPDeliveryStartYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then

                                    intMon = .intPMon
                                    intTue = .intPTue
                                    intWed = .intPWed
                                    intThu = .intPThu
                                    intFri = .intPFri
                                    intSat = .intPSat
                                    intSun = .intPSun


                                ElseIf .intPDeliveryStartYMD <= intSelectDay And intSelectDay >= .intDeliveryStartYMD Then

                                    intMon = .intMon
                                    intTue = .intTue
                                    intWed = .intWed
                                    intThu = .intThu
                                    intFri = .intFri
                                    intSat = .intSat
                                    intSun = .intSun

                                End If

                            End If

                        End If

                    End If

                End If

            End With

        Next

    End Sub

    ''' <summary>
    ''' True when intSelectDay falls inside a delivery stop from any rest row at or after
    ''' intRirekiID; once set it is never cleared, so one matching row is enough.
    ''' </summary>
    Public Function GF_GetRirekiRestInfo(ByVal intSelectDay As Integer, ByVal intRirekiID As Integer) As Boolean

        Dim intInx As Integer
        Dim blnCheckLog As Boolean = False

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_REST_DELIVERY And
            p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_REST_DELIVERY Then

                Continue For

            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                ' Rows older than intRirekiID are ignored.
                If .intRirekiID >= intRirekiID Then

                    ' For rows re-marked deleted, or changed rows with a recorded stop end, a stop
                    ' whose recorded end is earlier than DeliveryStopEndYMD counts only up to the
                    ' day before that recorded end; otherwise the window runs from
                    ' DeliveryStopStartYMD to DeliveryStopEndYMD inclusive.
                    If .intAddNewFlg = LOGDATA_DELDATA Or
                        (.intAddNewFlg = LOGDATA_CHGDATA And .intPDeliveryStopEndYMD <> CON_DAITYOU_ROCKZERO) Then

                        If .intDeliveryStopEndYMD > .intPDeliveryStopEndYMD Then

                            ' The day before is found through a Date so month and year ends roll
                            ' over correctly, then converted back to a YYYYMMDD number for the
                            ' comparison.
                            If (.intDeliveryStopStartYMD <= intSelectDay) And
                            (intSelectDay <= (GF_DateToInt(DateAdd(DateInterval.Day, -1, GF_IntToDate(CInt(.intPDeliveryStopEndYMD))), enuChangeYMD.ChangeYYYYMMDD))) Then

                                blnCheckLog = True

                            End If

                        Else

                            If .intDeliveryStopStartYMD <= intSelectDay And intSelectDay <= .intDeliveryStopEndYMD Then

                                blnCheckLog = True

                            End If

                        End If

                    Else

                        If .intDeliveryStopStartYMD <= intSelectDay And intSelectDay <= .intDeliveryStopEndYMD Then

                            blnCheckLog = True
                        End If

                    End If

                End If

            End With

        Next

        Return blnCheckLog

    End Function

    ''' <summary>
    ''' True when intSelectDay lies in a pattern row's gap, from PDeliveryEndYMD up to the day
    ''' before DeliveryStartYMD. intRirekiID is raised to each matching row's ID during the scan, so
    ''' the caller gets the last row whose previous end is on or before the day, and later rows must
    ''' have at least that ID. Example: previous end 10 and start 20 give True for day 15; day 25
    ''' only updates intRirekiID.
    ''' </summary>
    Public Function GF_GetRirekiStopInfo(ByVal intSelectDay As Integer, ByRef intRirekiID As Integer) As Boolean

        Dim intInx As Integer
        Dim blnCheckLog As Boolean = False

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM Then
                Continue For
            End If

            With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                If .intRirekiID >= intRirekiID Then

                    ' AndAlso skips a row with no previous end (0) without comparing it to the
                    ' day.
                    If .intPDeliveryEndYMD <> CON_DAITYOU_ROCKZERO AndAlso intSelectDay >= .intPDeliveryEndYMD Then

                        intRirekiID = .intRirekiID

                        If .intPDeliveryEndYMD <= intSelectDay And intSelectDay < .intDeliveryStartYMD Then
                            blnCheckLog = True
                        End If

                    End If

                End If

            End With

        Next

        Return blnCheckLog

    End Function

    ''' <summary>
    ''' Start day governing intSelectDay. Add-item and item-change rows supply their start for any
    ''' day; pattern rows at or after intRirekiID supply it only when they carry a previous end and
    ''' the day qualifies. The last match wins and 0 is returned when none does.
    ''' </summary>
    Public Function GF_GetRirekiStartDay(ByVal intSelectDay As Integer, Optional ByRef intRirekiID As Integer = 0) As Integer

        Dim intInx As Integer
        Dim intStartDay As Integer

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_MULTIPLY_ITEM And
                p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_CHANGE_ITEM And
                p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID <> CON_MNU_ADD_ITEM Then

                Continue For

            End If

            If (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_ADD_ITEM) And (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intAddNewFlg = LOGDATA_ADDNEW Or p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intAddNewFlg = LOGDATA_DELDATA) Then
                intStartDay = p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intDeliveryStartYMD
            ElseIf (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_CHANGE_ITEM) And (p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intAddNewFlg = LOGDATA_UPDATE Or p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intAddNewFlg = LOGDATA_DELDATA) Then
                intStartDay = p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intDeliveryStartYMD
            ElseIf p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intRirekiID >= intRirekiID Then

                With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                    If .intPDeliveryEndYMD <> CON_DAITYOU_ROCKZERO Then

                        If .intPDeliveryEndYMD >= .intDeliveryStartYMD Then

                            If .intDeliveryStartYMD <= intSelectDay Then

                                intStartDay = p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intDeliveryStartYMD

                            End If

                        Else

                            ' These two checks together pick the new start for any day on or after
                            ' PDeliveryEndYMD. Example: previous end 10 and start 20 give 20 for
                            ' days 15 and 25, and nothing from this row for day 5.
                            If .intPDeliveryEndYMD <= intSelectDay And .intDeliveryStartYMD <= intSelectDay Then

                                intStartDay = p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intDeliveryStartYMD

                            End If

                            If .intPDeliveryEndYMD <= intSelectDay And intSelectDay <= .intDeliveryStartYMD Then


                                intStartDay = p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intDeliveryStartYMD

                            End If

                        End If

                    End If

                End With

            End If

        Next

        Return intStartDay

    End Function
    ''' <summary>
    ''' Start of the delivery pattern for intSelectDay: begins from GF_GetRirekiStartDay over all
    ''' rows, then lets every pattern row override it. If a row's start was not moved later, its new
    ''' start replaces the result once the day reaches it; if it was moved later, days from the
    ''' previous start to the day before the new start get the previous start and every other day
    ''' gets the new start.
    ''' </summary>
    Public Function GF_GetDeliPatternStartDay(ByVal intSelectDay As Integer) As Integer

        Dim intStartDay As Integer

        intStartDay = GF_GetRirekiStartDay(intSelectDay, CON_DAITYOU_ROCKZERO)
        Dim intInx As Integer

        For intInx = CON_DAITYOU_ROCKZERO To p_usrDailyContract(p_intContractInx).tblRirekiInfo.Length - 1

            If p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx).intActionID = CON_MNU_MULTIPLY_ITEM Then

                With p_usrDailyContract(p_intContractInx).tblRirekiInfo(intInx)

                    ' Example: previous start 10 and start 20 give 10 for day 15 and 20 for days 5
                    ' and 25; previous start 20 and start 10 give 10 for any day from 10 on.
                    If .intPDeliveryStartYMD >= .intDeliveryStartYMD Then


                        If .intDeliveryStartYMD <= intSelectDay Then

                            intStartDay = .intDeliveryStartYMD

                        End If

                    Else

                        If .intPDeliveryStartYMD <= intSelectDay And .intDeliveryStartYMD > intSelectDay Then
                            intStartDay = .intPDeliveryStartYMD
                        Else
                            intStartDay = .intDeliveryStartYMD
                        End If

                    End If

                End With

            End If

        Next

        Return intStartDay

    End Function

End Class
