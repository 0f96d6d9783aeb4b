''' <summary>
''' Gathers the data lookups and calculations that report printing relies on: course delivery
''' weekdays, master codes and names, a contract's state on a given day, a client's course history
''' and a per-PC copy of delivery rows. Each database routine creates its own clsDB, builds SQL text
''' around the dealer id gintHanbaitenId and, for master tables, the version and multi-base flags,
''' and reports success as a Boolean. Weekday flags from GF_GetDeliveryYobiData feed
''' GF_CalcDeliveryYobi. The array built by PF_GetClientCourseInfo is what PF_CheckClientCourse
''' expects. The work table is cleared for this PC before any rows are copied into it.
''' </summary>
Module mod_Report_cmn
    ''' <summary>
    ''' One period of a client's course history, filled by PF_GetClientCourseInfo. intStartYMD and
    ''' intEndYMD are integer dates compared numerically. After normalization each period ends where
    ''' the next one begins.
    ''' </summary>
    Public Structure CourseRirekiInfo
        Public intShopID As Integer
        Public intDeliveryID As Integer
        Public intRirekiID As Integer
        Public intStartYMD As Integer
        Public intEndYMD As Integer
    End Structure
    ''' <summary>
    ''' Contract state for one client contract. Callers set intShopID, intClientID and intContractID
    ''' as lookup keys. The PF_ contract methods fill the other fields from TblContract or by
    ''' replaying TblContractRireki. The seven weekday fields hold the contract's Mon..Sun column
    ''' values, with 0 when a column is null.
    ''' </summary>
    Public Structure ContractInfo
        Public intShopID As Integer
        Public intContractID As Integer
        Public intSyohinID As Integer
        Public intSyohinRecordID As Integer
        Public intClientID As Integer
        Public intDeliveryStartYMD As Integer
        Public intDeliveryEndYMD As Integer
        Public intDeliveryTypeID As Integer
        ''' <summary>
        ''' Free data paired with intDeliveryTypeID. GF_GetMasterDataInfo shows it verbatim when the
        ''' type is -1 and appends 週 to it when the type is 3.
        ''' </summary>
        Public strDeliveryTypeData As String
        Public intHolidayDeliveryTypeID As Integer
        Public intMon As Integer
        Public intTue As Integer
        Public intWed As Integer
        Public intThu As Integer
        Public intFri As Integer
        Public intSat As Integer
        Public intSun As Integer
        Public intPrice As Integer
        Public intDeliveryStopStartYMD As Integer
        Public intDeliveryStopEndYMD As Integer
        Public intEmpID As Integer
    End Structure
    ''' <summary>
    ''' Display codes and names for one client product line, filled by GF_GetMasterDataInfo from the
    ''' shop, course, product, collect kind and common masters.
    ''' </summary>
    Public Structure usrClientSyohin
        ''' <summary>
        ''' Shop code immediately followed by course code, with no separator.
        ''' </summary>
        Public ShopAndCourseCD As String
        Public ShopCD As String
        Public ShopName As String
        Public CourseCD As String
        Public CourseName As String
        Public CK_CD As String
        Public CK_Name As String
        Public SyohinCD As String
        Public SyohinName As String
        Public SyohinSortNo As Integer
        Public Price As Integer
        ''' <summary>
        ''' Empty for delivery type 1, the raw type data for -1, the type data plus 週 for 3, and
        ''' otherwise the Note of the matching common master row.
        ''' </summary>
        Public DeliPattern As String
#Region "週イレギュラー用"
        ''' <summary>
        ''' Not assigned anywhere in this module.
        ''' </summary>
        Public DeliInfo As String
#End Region
        ''' <summary>
        ''' Note from the holiday-delivery common master row, or ★ when no row matches.
        ''' </summary>
        Public DeliHolidayWay As String
        ''' <summary>
        ''' Course_YobiCalc_Kubun of the course, 0 when the column is null.
        ''' </summary>
        Public CourYobiCalcKubun As Integer
    End Structure
    ''' <summary>
    ''' Seven per-weekday integers. They serve both as 0/1 delivery flags read from MstCourse and as
    ''' quantities (contract values and calculated results).
    ''' </summary>
    Public Structure usrYobi
        Public Mon As Integer
        Public Tue As Integer
        Public Wed As Integer
        Public Thu As Integer
        Public Fri As Integer
        Public Sat As Integer
        Public Sun As Integer
    End Structure

    ''' <summary>
    ''' Course_Kubun value that GF_GetDeliveryYobiData requires in its course lookup.
    ''' </summary>
    Private Const COURSEKUBUN_DELI As Integer = 0

    ''' <summary>
    ''' Reads the Deli_Mon..Deli_Sun flags of one undeleted course for the current dealer into
    ''' out_YobiInfo. When no course row matches, every day is written as 0 and the result is still
    ''' True. False comes only from a failed open, a failed read or an exception; in that case
    ''' out_YobiInfo is left as it was.
    ''' </summary>
    Public Function GF_GetDeliveryYobiData(ByVal in_DeliveryID As Integer, _
                                            ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo, _
                                            ByRef out_YobiInfo As mod_Report_cmn.usrYobi) As Boolean
        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String
        Dim intMon As Integer = 0 '月曜
        Dim intTue As Integer = 0 '火曜
        Dim intWed As Integer = 0 '水曜
        Dim intThu As Integer = 0 '木曜
        Dim intFri As Integer = 0 '金曜
        Dim intSat As Integer = 0 '土曜
        Dim intSun As Integer = 0 '日曜
        Dim bytRet As Boolean = False

        With cDB

            Try

                ' Selects the seven delivery flags of the course. The clauses below narrow the
                ' rows to the dealer, optionally a shop, the course id, the delivery kind and
                ' undeleted rows.
                strSQL = "SELECT Deli_Mon, Deli_Tue, Deli_Wed, Deli_Thu, Deli_Fri, Deli_Sat, Deli_Sun"
                strSQL = strSQL & " FROM MstCourse"
                strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                ' Shop filtering applies only for version series 1.6. With multi-base on and a
                ' shop given, the query uses either that shop's own masters or the shared masters
                ' of shop 1. With multi-base off, shop 1 is used. A shop id of -1 adds no shop
                ' filter.
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If sttInfo.intShopID <> -1 Then
                            If g_MltiBasedMasterFlg = True Then
                                strSQL = strSQL & "AND Course_ShopID = " & sttInfo.intShopID
                            Else
                                ' マスタを共有する
                                strSQL = strSQL & "AND Course_ShopID = 1"
                            End If
                        End If
                    Else
                        strSQL = strSQL & "AND Course_ShopID = 1"
                    End If
                End If
                strSQL = strSQL & " AND Course_ID = " & in_DeliveryID
                ' Only courses of kind COURSEKUBUN_DELI (0) are read.
                strSQL = strSQL & " AND Course_Kubun = " & COURSEKUBUN_DELI
                strSQL = strSQL & " AND DEL_FLG = 0"

                If .GF_DBOpen() = False Then
                    Exit Try
                End If
                If .GF_DBReader(strSQL, OCR, CType(-1, CommandBehavior)) = False Then
                    Exit Try
                End If

                ' Only the first matching row is read, and a null flag counts as 0.
                If OCR.Read Then

                    intMon = GS_NullToIIf(OCR.Item("Deli_Mon"), 0)
                    intTue = GS_NullToIIf(OCR.Item("Deli_Tue"), 0)
                    intWed = GS_NullToIIf(OCR.Item("Deli_Wed"), 0)
                    intThu = GS_NullToIIf(OCR.Item("Deli_Thu"), 0)
                    intFri = GS_NullToIIf(OCR.Item("Deli_Fri"), 0)
                    intSat = GS_NullToIIf(OCR.Item("Deli_Sat"), 0)
                    intSun = GS_NullToIIf(OCR.Item("Deli_Sun"), 0)
                Else

                End If

                ' Written on both the found and the not-found path, so a missing course yields
                ' all-zero flags rather than stale values.
                out_YobiInfo.Mon = intMon
                out_YobiInfo.Tue = intTue
                out_YobiInfo.Wed = intWed
                out_YobiInfo.Thu = intThu
                out_YobiInfo.Fri = intFri
                out_YobiInfo.Sat = intSat
                out_YobiInfo.Sun = intSun

                bytRet = True

            Catch ex As Exception
                ' The error number and description are shown to the user and then cleared; bytRet
                ' stays False.
                Call GS_OkOnlyCriticalMSG("エラー番号 " & Err.Number & ":" & Err.Description)
                Call Err.Clear()
            Finally

                ' Runs on every path, including Exit Try, so reader and connection are closed
                ' before the return.
                Call .GS_DRClose(OCR)
                Call .GS_DBClose()

            End Try

        End With

        Return bytRet
    End Function


    ''' <summary>
    ''' Moves each weekday's contract quantity onto a delivery day: a non-delivery day carries its
    ''' quantity to the nearest earlier delivery day in the week, wrapping around. The first flagged
    ''' day in Monday-to-Sunday order fixes the starting point. The days are then visited backwards
    ''' from the day before it. The walk therefore ends on that delivery day, and no carried amount
    ''' is left over.
    ''' </summary>
    Public Function GF_CalcDeliveryYobi(ByVal in_DeliveryYobiInfo As mod_Report_cmn.usrYobi, _
                                        ByVal in_ContractYobiInfo As mod_Report_cmn.usrYobi, _
                                        ByRef out_YobiInfo As mod_Report_cmn.usrYobi) As Boolean
        Dim bytRet As Boolean
        Dim intHonsu As Integer = 0 '本数

        Try

            bytRet = False

            ' Cleared first, so non-delivery days come out as 0, and every day does when no day is
            ' flagged.
            out_YobiInfo.Mon = 0
            out_YobiInfo.Tue = 0
            out_YobiInfo.Wed = 0
            out_YobiInfo.Thu = 0
            out_YobiInfo.Fri = 0
            out_YobiInfo.Sat = 0
            out_YobiInfo.Sun = 0

            ' Example with deliveries on Monday and Thursday and 1 per day. Sun, Sat and Fri build
            ' a carry of 3, so Thursday gets 3+1=4. Wed and Tue then carry 2, so Monday gets
            ' 2+1=3. The weekly total of 7 is kept.
            If in_DeliveryYobiInfo.Mon = 1 Then
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
            ElseIf in_DeliveryYobiInfo.Tue = 1 Then
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
            ElseIf in_DeliveryYobiInfo.Wed = 1 Then
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)

            ElseIf in_DeliveryYobiInfo.Thu = 1 Then

                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)


            ElseIf in_DeliveryYobiInfo.Fri = 1 Then

                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)

            ElseIf in_DeliveryYobiInfo.Sat = 1 Then

                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)

            ElseIf in_DeliveryYobiInfo.Sun = 1 Then

                ' Reached only when Sunday is the sole delivery day, so every other day's quantity
                ' ends up on Sunday.
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sat, in_ContractYobiInfo.Sat, out_YobiInfo.Sat, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Fri, in_ContractYobiInfo.Fri, out_YobiInfo.Fri, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Thu, in_ContractYobiInfo.Thu, out_YobiInfo.Thu, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Wed, in_ContractYobiInfo.Wed, out_YobiInfo.Wed, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Tue, in_ContractYobiInfo.Tue, out_YobiInfo.Tue, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Mon, in_ContractYobiInfo.Mon, out_YobiInfo.Mon, intHonsu)
                Call PS_DeliveryYobiHonsu(in_DeliveryYobiInfo.Sun, in_ContractYobiInfo.Sun, out_YobiInfo.Sun, intHonsu)

            Else


            End If
            ' A week with no flagged day still counts as success, with every output day 0. An
            ' exception leaves the result False without any message.
            bytRet = True

        Catch ex As Exception

        End Try

        Return bytRet
    End Function
    ''' <summary>
    ''' One step of the backward walk. A delivery day takes its own contract quantity plus the
    ''' carried amount and resets the carry. Any other day adds its quantity to the carry. Only a
    ''' flag value of exactly 1 counts as a delivery day.
    ''' </summary>
    Private Sub PS_DeliveryYobiHonsu(ByVal in_DeliYobi As Integer, _
                             ByVal in_ContractYobi As Integer, _
                             ByRef out_CalcYobi As Integer, _
                             ByRef out_intHonsu As Integer)

        If in_DeliYobi = 1 Then
            ' Assigns rather than adds; each day is visited once per walk, so no earlier result
            ' for this day is overwritten.
            out_CalcYobi = out_intHonsu + in_ContractYobi
            out_intHonsu = 0
        Else
            out_intHonsu = out_intHonsu + in_ContractYobi
        End If

    End Sub

    ''' <summary>
    ''' Fills ClientSyohinData with display codes and names through up to six lookups in turn on one
    ''' connection: shop, course, product, collect kind, delivery pattern and holiday delivery way.
    ''' A missing master row leaves its fields unset without failing. A failed reader call stops the
    ''' sequence, keeps the fields gathered so far and returns False.
    ''' </summary>
    Public Function GF_GetMasterDataInfo(ByVal in_CourseID As Integer, _
                                           ByVal in_SyohinID As Integer, _
                                           ByVal in_CollectKindID As Integer, _
                                           ByVal in_DeliveryTypeID As Integer, _
                                           ByVal in_DeliveryTypeData As String, _
                                           ByVal in_HolidayDeliveryID As Integer, _
                                           ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo, _
                                           ByRef ClientSyohinData As mod_Report_cmn.usrClientSyohin, _
                                           Optional ByVal intShopID As Integer = 1) As Boolean
        Dim strSQL As String = ""
        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim bytRet As Boolean = False


        Try
            ' Resets every field to its default so nothing from an earlier call survives; strings
            ' start as Nothing, not as empty text.
            ClientSyohinData = Nothing

            If cDB.GF_DBOpen() = False Then
                Exit Try
            End If

            strSQL = " SELECT MstShop.Shop_CD"
            strSQL = strSQL & ", MstShop.Shop_Name"
            strSQL = strSQL & " FROM MstShop"
            strSQL = strSQL & " WHERE MstShop.HanbaitenID = " & gintHanbaitenId
            ' This lookup uses the optional intShopID argument (default 1), while the later master
            ' lookups filter by sttInfo.intShopID.
            strSQL = strSQL & " AND MstShop.Shop_ID = " & intShopID
            strSQL = strSQL & " AND MstShop.DEL_FLG = 0"

            ' CommandBehavior.SingleRow: at most one row is expected for each lookup.
            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If

            If OCR.Read Then
                ClientSyohinData.ShopCD = GS_NullToIIf(OCR.Item("Shop_CD"), "")
                ClientSyohinData.ShopName = GS_NullToIIf(OCR.Item("Shop_Name"), "")
            Else
            End If
            ' Each reader is closed before the next query reuses OCR on the same connection.
            Call cDB.GS_DRClose(OCR)

            strSQL = "SELECT MstCourse.Course_CD"
            strSQL = strSQL & ", MstCourse.Course_Name"
            strSQL = strSQL & ", MstCourse.Course_YobiCalc_Kubun"
            strSQL = strSQL & " FROM MstCourse"
            strSQL = strSQL & " WHERE MstCourse.HanbaitenID = " & gintHanbaitenId
            ' Same version-1.6 shop filter as in GF_GetDeliveryYobiData, applied here to
            ' MstCourse.Course_ShopID.
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If sttInfo.intShopID <> -1 Then
                        If g_MltiBasedMasterFlg = True Then
                            strSQL = strSQL & "AND MstCourse.Course_ShopID = " & sttInfo.intShopID
                        Else
                            ' マスタを共有する
                            strSQL = strSQL & "AND MstCourse.Course_ShopID =1 "
                        End If
                    End If
                Else
                    strSQL = strSQL & "AND MstCourse.Course_ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND MstCourse.Course_ID = " & in_CourseID
            strSQL = strSQL & " AND MstCourse.DEL_FLG = 0"

            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If
            If OCR.Read Then
                ' Relies on the shop query having run first. If no shop row was found, ShopCD is
                ' Nothing and the course code stands alone. Shop code 01 with course code 05 gives
                ' 0105.
                ClientSyohinData.ShopAndCourseCD = ClientSyohinData.ShopCD & GS_NullToIIf(OCR.Item("Course_CD"), "")
                ClientSyohinData.CourseCD = GS_NullToIIf(OCR.Item("Course_CD"), "")
                ClientSyohinData.CourseName = GS_NullToIIf(OCR.Item("Course_Name"), "")
                ClientSyohinData.CourYobiCalcKubun = GS_NullToIIf(OCR.Item("Course_YobiCalc_Kubun"), 0)
            Else

            End If
            Call cDB.GS_DRClose(OCR)


            strSQL = "SELECT "
            strSQL = strSQL & " MstSyohin.Syo_SortNo"
            strSQL = strSQL & ", MstSyohin.Syo_CD"
            strSQL = strSQL & ", MstSyohin.Syo_Name"
            strSQL = strSQL & ", MstSyohin.Syo_NickName"
            strSQL = strSQL & " FROM MstSyohin"
            strSQL = strSQL & " WHERE MstSyohin.HanbaitenID = " & gintHanbaitenId
            ' Same shop filter, applied to Syo_ShopID.
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If sttInfo.intShopID <> -1 Then
                        If g_MltiBasedMasterFlg = True Then
                            strSQL = strSQL & "AND MstSyohin.Syo_ShopID = " & sttInfo.intShopID
                        Else
                            ' マスタを共有する
                            strSQL = strSQL & "AND MstSyohin.Syo_ShopID = 1"
                        End If
                    End If
                Else
                    strSQL = strSQL & "AND MstSyohin.Syo_ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND MstSyohin.Syo_ID = " & in_SyohinID
            strSQL = strSQL & " AND MstSyohin.DEL_FLG = 0"

            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If
            If OCR.Read Then
                ClientSyohinData.SyohinCD = GS_NullToIIf(OCR.Item("Syo_CD"), "")
                ClientSyohinData.SyohinName = GS_NullToIIf(OCR.Item("Syo_Name"), "")
                ' The sort number falls back to 0. Syo_NickName is selected but never read.
                ClientSyohinData.SyohinSortNo = GS_NullToIIf(OCR.Item("Syo_SortNo"), 0)
            Else
            End If
            Call cDB.GS_DRClose(OCR)


            strSQL = "SELECT "
            strSQL = strSQL & " MstCollectKind.CK_CD"
            strSQL = strSQL & ", MstCollectKind.CK_Name"
            strSQL = strSQL & " FROM MstCollectKind"
            strSQL = strSQL & " WHERE MstCollectKind.HanbaitenID = " & gintHanbaitenId
            ' Same shop filter, applied to CK_ShopID.
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If sttInfo.intShopID <> -1 Then
                        If g_MltiBasedMasterFlg = True Then
                            strSQL = strSQL & "AND MstCollectKind.CK_ShopID = " & sttInfo.intShopID
                        Else
                            ' マスタを共有する
                            strSQL = strSQL & "AND MstCollectKind.CK_ShopID = 1"
                        End If
                    End If
                Else
                    strSQL = strSQL & "AND MstCollectKind.CK_ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND MstCollectKind.CK_ID = " & in_CollectKindID
            strSQL = strSQL & " AND MstCollectKind.DEL_FLG = 0"

            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If
            If OCR.Read Then
                ClientSyohinData.CK_CD = GS_NullToIIf(OCR.Item("CK_CD"), "")
                ClientSyohinData.CK_Name = GS_NullToIIf(OCR.Item("CK_Name"), "")
            Else
            End If
            Call cDB.GS_DRClose(OCR)

            ' Delivery type 1 has no pattern text and -1 shows the caller's own type data. Any
            ' other type looks up its Note in the common master.
            If in_DeliveryTypeID = 1 Then
                ClientSyohinData.DeliPattern = ""
            Else
                If in_DeliveryTypeID = -1 Then
                    ClientSyohinData.DeliPattern = in_DeliveryTypeData
                Else
                    strSQL = "SELECT "
                    strSQL = strSQL & " Note"
                    strSQL = strSQL & " FROM MstCommon"
                    strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                    strSQL = strSQL & " AND MstSubNo = " & in_DeliveryTypeID
                    ' The row is picked by MstNo PB_DELIVERY_WAY together with MstSubNo equal to
                    ' the delivery type id.
                    strSQL = strSQL & " AND MstNo = " & PB_DELIVERY_WAY
                    strSQL = strSQL & " AND DEL_FLG = 0"
                    If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                        Exit Try
                    End If

                    ' Only the first row is used. For type 3 the Note is ignored and the caller's
                    ' data gets 週 appended, so data 2 becomes 2週. When no row exists, DeliPattern
                    ' stays Nothing, even for type 3.
                    If OCR.HasRows Then
                        While OCR.Read
                            If in_DeliveryTypeID = 3 Then
                                ClientSyohinData.DeliPattern = in_DeliveryTypeData & "週"
                            Else
                                ClientSyohinData.DeliPattern = GS_NullToIIf(OCR.Item("Note"), "")
                            End If
                            Exit While

                        End While
                    Else
                    End If
                    ' Closed only on this branch, because types 1 and -1 open no reader here.
                    Call cDB.GS_DRClose(OCR)
                End If
            End If

            strSQL = "SELECT "
            strSQL = strSQL & " Note"
            strSQL = strSQL & " FROM MstCommon"
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND MstSubNo = " & in_HolidayDeliveryID
            ' Runs on every call, whatever the delivery type; holiday ways are keyed by the
            ' holiday delivery id under PB_HOLIDAY_DELI_MSTNO.
            strSQL = strSQL & " AND MstNo = " & PB_HOLIDAY_DELI_MSTNO
            strSQL = strSQL & " AND DEL_FLG = 0"
            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If

            If OCR.HasRows Then
                While OCR.Read
                    ClientSyohinData.DeliHolidayWay = GS_NullToIIf(OCR.Item("Note"), "")
                    Exit While
                End While
            Else
                ' Shown in place of a holiday way when no matching row exists.
                ClientSyohinData.DeliHolidayWay = "★"
            End If

            ' Reached only when every lookup ran without a reader failure, whether or not each one
            ' found a row.
            bytRet = True

        Catch ex As Exception
            Call GS_OkOnlyCriticalMSG(Err.Number & ":" & Err.Description)
            Call Err.Clear()
        Finally
            'リーダークローズ
            Call cDB.GS_DRClose(OCR)
            'クローズ
            Call cDB.GS_DBClose()

        End Try

        Return bytRet
    End Function


    ''' <summary>
    ''' Counts contract rows joined with their client, client delivery, course and closing period
    ''' rows. The count is limited by the caller's condition and by a closing period that contains
    ''' in_StandardDate. in_SQLWhere is appended right after the joins, so it must begin with WHERE
    ''' and a condition, since the date test is added with AND. With bounds 100 and 200, standard
    ''' dates 100 through 200 match.
    ''' </summary>
    Private Function GF_GetTaisyoCnt(ByVal in_StandardDate As Integer, _
                                     ByVal in_SQLWhere As String, _
                                     ByRef out_Result As Integer) As Boolean

        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim intKekkaCnt As Integer = 0

        Dim bytRet As Boolean = False

        Try

            If cDB.GF_DBOpen() = False Then
                Exit Try
            End If

            strSQL = "SELECT COUNT(TblContract.Syo_ID) AS KekkaCnt"
            ' With inner joins, a contract lacking a matching client, client delivery, course or
            ' closing row is not counted, and a contract joined to several closing rows is counted
            ' once per row.
            strSQL = strSQL & " FROM ((((TblContract"
            strSQL = strSQL & " INNER JOIN TblClient"
            strSQL = strSQL & " ON (TblContract.HanbaitenID = TblClient.HanbaitenID) AND (TblContract.ClientID = TblClient.ClientID))"

            strSQL = strSQL & " INNER JOIN TblClientDelivery"
            strSQL = strSQL & " ON (TblContract.HanbaitenID = TblClientDelivery.HanbaitenID) AND (TblContract.ClientID = TblClientDelivery.ClientID))"

            strSQL = strSQL & " INNER JOIN MstCourse"
            strSQL = strSQL & " ON (TblClientDelivery.HanbaitenID = MstCourse.HanbaitenID) AND (TblClientDelivery.DeliveryId = MstCourse.Course_ID))"

            strSQL = strSQL & " INNER JOIN TblSime"
            strSQL = strSQL & " ON (TblContract.ClientID = TblSime.ClientID AND TblContract.HanbaitenID = TblSime.HanbaitenID"
            strSQL = strSQL & "))"
            strSQL = strSQL & in_SQLWhere
            ' Both date bounds are inclusive.
            strSQL = strSQL & " AND (TblSime.DetailStartYMD <= " & in_StandardDate
            strSQL = strSQL & " AND TblSime.DetailEndYMD >= " & in_StandardDate & ")"


            If cDB.GF_DBReader(strSQL, OCR, CommandBehavior.SingleRow) = False Then
                Exit Try
            End If

            If OCR.Read Then
                ' COUNT skips rows whose Syo_ID is null; a null count result becomes 0.
                intKekkaCnt = GS_NullToIIf(OCR.Item("KekkaCnt"), 0)
            Else

            End If
            ' If anything fails before this line, out_Result keeps its incoming value.
            out_Result = intKekkaCnt

            bytRet = True

        Catch ex As Exception
            Call GS_OkOnlyCriticalMSG(Err.Number & ":" & Err.Description)
            Call Err.Clear()
        Finally

            Call cDB.GS_DRClose(OCR)
            Call cDB.GS_DBClose()
        End Try

        Return bytRet

    End Function

    ''' <summary>
    ''' Rebuilds this PC's copy of delivery rows: it clears WrkNohin for the PC and dealer, then
    ''' copies the TblNohin rows chosen by in_strWhere. The copy is not attempted if the delete
    ''' fails. The result is False when either step fails or when no row was copied.
    ''' </summary>
    Public Function GF_MakeWorkNohinData(ByVal in_strWhere As String) As Boolean
        Dim bytRet As Boolean = False

        If DelWorkTableData() = False Then

        Else
            If AddData_NohinData(in_strWhere) = False Then

            Else
                bytRet = True
            End If
        End If


        Return bytRet
    End Function
    ''' <summary>
    ''' Deletes only the rows tagged with this PC's name and the current dealer, so other PCs' work
    ''' rows stay untouched.
    ''' </summary>
    Private Function DelWorkTableData() As Boolean
        Dim cDB As New clsDB
        Dim bytRet As Boolean = False

        ' The connection is closed on each return path.
        If cDB.GF_DBOpen = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If
        Dim strSQL As String = ""
        strSQL = "Delete From WrkNohin "
        ' Single quotes in the PC name are doubled so the SQL literal stays intact.
        strSQL = strSQL & "Where PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
        strSQL = strSQL & "And HanbaitenID = " & gintHanbaitenId & ""

        If cDB.GF_DBExecute(strSQL, False) = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If
        Call cDB.GS_DBClose()
        bytRet = True

        Return bytRet
    End Function

    ''' <summary>
    ''' Copies matching TblNohin rows into WrkNohin and tags each one with this PC, the user and the
    ''' current time. The INSERT has no column list, so the SELECT order must match the WrkNohin
    ''' column order exactly. in_strWhere is appended after FROM TblNohin and must supply its own
    ''' WHERE keyword.
    ''' </summary>
    Private Function AddData_NohinData(ByVal in_strWhere As String) As Boolean
        Dim cDB As New clsDB
        Dim bytRet As Boolean
        Dim strSQL As String = ""
        ' Handed to GF_DBExecute and then tested against 0 to decide whether any row was copied.
        Dim AccountName As Integer

        strSQL = "Insert Into WrkNohin "
        strSQL = strSQL & "SELECT "

        strSQL = strSQL & "NohinID,"
        strSQL = strSQL & "HanbaitenID,"
        strSQL = strSQL & "ClientID,"
        strSQL = strSQL & "SyohinID,"
        strSQL = strSQL & "SyohinRecordID,"
        strSQL = strSQL & "ContractID,"
        strSQL = strSQL & "DeliveryID,"
        strSQL = strSQL & "UriageYm,"
        strSQL = strSQL & "Ymd,"
        strSQL = strSQL & "WeekDay,"
        strSQL = strSQL & "CollectKindID,"
        strSQL = strSQL & "SeikyuSime,"
        strSQL = strSQL & "DoubleDeliveryFLG,"
        strSQL = strSQL & "ItemCnt,"
        strSQL = strSQL & "ItemUnit,"
        strSQL = strSQL & "PItemCnt,"
        strSQL = strSQL & "PItemUnit,"
        strSQL = strSQL & "TaxKbn,"
        strSQL = strSQL & "SeikyuFlg,"
        strSQL = strSQL & "NyukinFlg,"
        ' PC and user names come from globals, with quotes doubled so names containing an
        ' apostrophe still form a valid literal.
        strSQL = strSQL & "'" & Replace(gstrPCName, "'", "''") & "' As PCNAME, "
        strSQL = strSQL & "'" & Replace(gstrUserId, "'", "''") & "' As USERNAME, "
        ' ADDDATE and MODDATE each get the current time, formatted with the current culture's
        ' general date and long time pattern.
        strSQL = strSQL & "'" & Format(Now, "G") & "' As ADDDATE, "
        strSQL = strSQL & "'" & Format(Now, "G") & "' As MODDATE, "
        strSQL = strSQL & "ShopID "

        ' Rows come from TblNohin unchanged apart from the tagging columns.
        strSQL = strSQL & "FROM TblNohin "

        strSQL = strSQL & in_strWhere

        If cDB.GF_DBOpen = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If

        If cDB.GF_DBExecute(strSQL, AccountName) = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If
        Call cDB.GS_DBClose()

        ' Zero copied rows shows the no-data message, and the method returns False even though the
        ' statement itself succeeded.
        If AccountName = 0 Then
            ' レコードが存在していない時は終了
            Call GS_OkOnlyInfoMSG("対象データがありません。")
        Else
            bytRet = True
        End If

        Return bytRet
    End Function


#Region "納品変更時の変更元データに利用する納品データの作成"
    ''' <summary>
    ''' Same clear-then-copy sequence as GF_MakeWorkNohinData, except that an empty copy still
    ''' returns True and shows no message.
    ''' </summary>
    Public Function GF_MakeWorkNohinDataForDeliveryChangeList(ByVal in_strWhere As String) As Boolean
        Dim bytRet As Boolean = False

        If DelWorkTableData() = False Then

        Else
            If AddData_NohinDataForDeliveryChangeList(in_strWhere) = False Then

            Else
                bytRet = True
            End If
        End If


        Return bytRet
    End Function
    ''' <summary>
    ''' Same column list and tagging as AddData_NohinData. The only difference is that GF_DBExecute
    ''' gets False as its second argument and the row count is not checked.
    ''' </summary>
    Private Function AddData_NohinDataForDeliveryChangeList(ByVal in_strWhere As String) As Boolean
        Dim cDB As New clsDB
        Dim bytRet As Boolean
        Dim strSQL As String = ""

        strSQL = "Insert Into WrkNohin "
        strSQL = strSQL & "SELECT "

        strSQL = strSQL & "NohinID,"
        strSQL = strSQL & "HanbaitenID,"
        strSQL = strSQL & "ClientID,"
        strSQL = strSQL & "SyohinID,"
        strSQL = strSQL & "SyohinRecordID,"
        strSQL = strSQL & "ContractID,"
        strSQL = strSQL & "DeliveryID,"
        strSQL = strSQL & "UriageYm,"
        strSQL = strSQL & "Ymd,"
        strSQL = strSQL & "WeekDay,"
        strSQL = strSQL & "CollectKindID,"
        strSQL = strSQL & "SeikyuSime,"
        strSQL = strSQL & "DoubleDeliveryFLG,"
        strSQL = strSQL & "ItemCnt,"
        strSQL = strSQL & "ItemUnit,"
        strSQL = strSQL & "PItemCnt,"
        strSQL = strSQL & "PItemUnit,"
        strSQL = strSQL & "TaxKbn,"
        strSQL = strSQL & "SeikyuFlg,"
        strSQL = strSQL & "NyukinFlg,"
        strSQL = strSQL & "'" & Replace(gstrPCName, "'", "''") & "' As PCNAME, "
        strSQL = strSQL & "'" & Replace(gstrUserId, "'", "''") & "' As USERNAME, "
        strSQL = strSQL & "'" & Format(Now, "G") & "' As ADDDATE, "
        strSQL = strSQL & "'" & Format(Now, "G") & "' As MODDATE, "
        strSQL = strSQL & "ShopID "

        strSQL = strSQL & "FROM TblNohin "

        strSQL = strSQL & in_strWhere

        If cDB.GF_DBOpen = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If

        If cDB.GF_DBExecute(strSQL, False) = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If
        Call cDB.GS_DBClose()

        bytRet = True

        Return bytRet
    End Function
#End Region

    ''' <summary>
    ''' Loads the stored state of one contract, keyed by sttInfo.intClientID and intContractID for
    ''' the current dealer. The values are written back into sttInfo together with the product's
    ''' Syo_Record_ID from MstSyohin. Returns True only when a row is found; with no row, sttInfo is
    ''' left unchanged.
    ''' </summary>
    Public Function PF_GetCurrent_ContractInfo(ByRef sttInfo As mod_Report_cmn.ContractInfo) As Boolean
        Dim strSQL As String = ""
        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim bytRet As Boolean = False

        strSQL = " SELECT TblContract.*, MstSyohin.Syo_Record_ID FROM TblContract "
        ' The join drops contracts whose product is marked deleted.
        strSQL = strSQL & " INNER JOIN MstSyohin ON TblContract.HanbaitenID = MstSyohin.HanbaitenID AND TblContract.Syo_ID = MstSyohin.Syo_ID "
        strSQL = strSQL & " WHERE TblContract.HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MstSyohin.DEL_FLG = 0 "
        strSQL = strSQL & " AND ClientID = " & sttInfo.intClientID
        strSQL = strSQL & " AND ContractID = " & sttInfo.intContractID


        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                ' The shop filter applies only in version 1.6 with multi-base on and a shop id
                ' other than -1.
                If sttInfo.intShopID <> -1 Then
                    strSQL = strSQL & " AND ShopID = " & sttInfo.intShopID
                End If
            End If
        End If

        Try
            If cDB.GF_DBOpen = False Then
                ' Returning inside Try still runs Finally, so reader and connection are closed.
                Return bytRet
            End If

            If cDB.GF_DBReader(strSQL, OCR, CType(-1, CommandBehavior)) = False Then
                Call cDB.GS_DRClose(OCR)
                Return bytRet
            End If

            If OCR.HasRows Then
                ' Only the first row is used.
                OCR.Read()
                ' Syo_ID, Syo_Record_ID, DeliveryStartYMD, DeliveryTypeID, HoliDayDeliveryTypeID
                ' and Price are assigned with no null fallback. A null in one of them raises an
                ' exception, which is reported below and makes the result False.
                sttInfo.intSyohinID = OCR.Item("Syo_ID")
                sttInfo.intSyohinRecordID = OCR.Item("Syo_Record_ID")
                sttInfo.intDeliveryStartYMD = OCR.Item("DeliveryStartYMD")
                ' A null end date becomes 0. The weekday, stop-period and employee fields likewise
                ' fall back to 0, and the type data to an empty string.
                sttInfo.intDeliveryEndYMD = GS_NullToIIf(OCR.Item("DeliveryEndYMD"), 0)
                sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                sttInfo.intPrice = OCR.Item("Price")
                sttInfo.intDeliveryStopStartYMD = GS_NullToIIf(OCR.Item("DeliveryStopStartYMD"), 0)
                sttInfo.intDeliveryStopEndYMD = GS_NullToIIf(OCR.Item("DeliveryStopEndYMD"), 0)
                sttInfo.intEmpID = GS_NullToIIf(OCR.Item("EmployeeID"), 0)
                bytRet = True
            End If

        Catch ex As Exception
            Call GS_OkOnlyCriticalMSG(Err.Number & ":" & Err.Description)
            Call Err.Clear()
        Finally
            'リーダークローズ
            Call cDB.GS_DRClose(OCR)
            'クローズ
            Call cDB.GS_DBClose()
        End Try

        Return bytRet
    End Function
    ''' <summary>指定された日に有効な契約内容を取得する</summary>
    Public Function PF_GetSelectDay_ContractInfo(ByVal intSelectDay As Integer, _
                                                 ByRef sttInfo As mod_Report_cmn.ContractInfo _
                                                 ) As Boolean
        ' Rebuilds the contract's state on intSelectDay by replaying its history rows in RirekiID
        ' order. Each applicable row overwrites the fields it governs, so the last applicable row
        ' wins. History rows carry the new values in plain columns and the values from before the
        ' change in P-prefixed columns. Each branch picks one set by comparing intSelectDay with
        ' DeliveryStartYMD and PDeliveryStartYMD. Returns True when at least one history row
        ' exists.
        Dim strSQL As String = ""
        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim bytRet As Boolean = False

        ' Holds the DeliveryStartYMD of an add-item row whose start lies after the selected day;
        ' later price-change rows compare against it.
        Dim intSTartDay As Integer = 0
        ' Set by a delivery-change row that is already in effect on the selected day. While it is
        ' False, multiply, price and holiday rows with AddNewFlg above 2 are skipped.
        Dim bytAddNew As Boolean = False

        strSQL = " SELECT * FROM TblContractRireki "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ClientID = " & sttInfo.intClientID
        strSQL = strSQL & " AND ContractID = " & sttInfo.intContractID


        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If sttInfo.intShopID <> -1 Then
                    strSQL = strSQL & " AND ShopID = " & sttInfo.intShopID
                End If
            End If
        End If

        'デリ商品変更、追加、単品変更RecordのID取得
        strSQL = strSQL & " AND ActionID IN (0, 3, 4, 6, 7, 11)"
        ' History is replayed in RirekiID order, so the order of the rows decides which values
        ' survive.
        strSQL = strSQL & " ORDER BY RirekiID"
        Try
            If cDB.GF_DBOpen = False Then
                Return bytRet
            End If

            ' A failed reader returns False, and Finally still closes reader and connection.
            If cDB.GF_DBReader(strSQL, OCR, CType(-1, CommandBehavior)) = False Then
                Call cDB.GS_DRClose(OCR)
                Return bytRet
            End If

            If OCR.HasRows Then
                'データがある場合
                Do While OCR.Read
                    ' Every row overwrites the product ids, so the ids of the last history row are
                    ' returned whatever its dates.
                    sttInfo.intSyohinID = OCR.Item("SyohinID")
                    sttInfo.intSyohinRecordID = OCR.Item("SyohinRecordID")
                    ' OCR.Item returns Object, so these comparisons are late-bound. A
                    ' delivery-change row that is effective by the selected day replaces the
                    ' weekday values.
                    If OCR.Item("ActionID") = CON_CHANGE_DELIVERY Then
                        If intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                            bytAddNew = True
                            sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                            sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                            sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                            sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                            sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                            sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                            sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                        Else
                            bytAddNew = False
                        End If
                    End If
                    ' Add-item rows count only with AddNewFlg 0 or 2. Each of their branches sets
                    ' start date, weekday values, delivery type, holiday type and price together
                    ' from one column set.
                    If OCR.Item("ActionID") = CON_MNU_ADD_ITEM And _
                        (OCR.Item("AddNewFlg") = 0 Or OCR.Item("AddNewFlg") = 2) Then
                        ' When the previous start is later than the new start, the new values
                        ' apply from DeliveryStartYMD on. Example: with PDeliveryStartYMD 300 and
                        ' DeliveryStartYMD 200, a selected day of 250 takes the plain columns and
                        ' 150 takes the P columns.
                        If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryStartYMD") Then
                            If intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                sttInfo.intDeliveryStartYMD = OCR.Item("DeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                sttInfo.intPrice = OCR.Item("Price")
                            ElseIf intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                sttInfo.intDeliveryStartYMD = OCR.Item("PDeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("PMon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("PTue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("PWed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("PThu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("PFri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("PSat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("PSun"), 0)

                                sttInfo.intDeliveryTypeID = OCR.Item("PDeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("PDeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                                sttInfo.intPrice = OCR.Item("PPrice")
                            End If
                        Else
                            ' Otherwise the change moves the start forward. With PDeliveryStartYMD
                            ' 100 and DeliveryStartYMD 200, day 150 takes the P columns and day
                            ' 250 the plain ones.
                            If OCR.Item("PDeliveryStartYMD") <= intSelectDay And _
                                intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                sttInfo.intDeliveryStartYMD = OCR.Item("PDeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("PMon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("PTue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("PWed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("PThu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("PFri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("PSat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("PSun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("PDeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("PDeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                                sttInfo.intPrice = OCR.Item("PPrice")
                            ElseIf OCR.Item("PDeliveryStartYMD") <= intSelectDay And _
                                intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                sttInfo.intDeliveryStartYMD = OCR.Item("DeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                sttInfo.intPrice = OCR.Item("Price")
                            Else
                                ' The selected day comes before both starts. The previous values
                                ' are kept, and the new start is stored in intSTartDay for later
                                ' price rows.
                                sttInfo.intDeliveryStartYMD = OCR.Item("PDeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("PMon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("PTue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("PWed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("PThu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("PFri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("PSat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("PSun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("PDeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("PDeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                                sttInfo.intPrice = OCR.Item("PPrice")
                                intSTartDay = OCR.Item("DeliveryStartYMD")
                            End If
                        End If
                    ElseIf OCR.Item("ActionID") = CON_MNU_CHANGE_ITEM And _
                        (OCR.Item("AddNewFlg") = 1 Or OCR.Item("AddNewFlg") = 2) Then
                        ' Change-item rows with AddNewFlg 1 or 2 apply their new values with no
                        ' date test.
                        sttInfo.intDeliveryStartYMD = OCR.Item("DeliveryStartYMD")
                        sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                        sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                        sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                        sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                        sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                        sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                        sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                        sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                        sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                        sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                        sttInfo.intPrice = OCR.Item("Price")
                    ElseIf OCR.Item("ActionID") = CON_MNU_MULTIPLY_ITEM Then

                        ' Multiply rows never change the price. Rows with AddNewFlg above 2 are
                        ' ignored unless a delivery change already took effect.
                        If bytAddNew = False And OCR.Item("AddNewFlg") > 2 Then
                        ElseIf OCR.Item("PDeliveryEndYMD") <> 0 And OCR.Item("DeliveryEndYMD") = 0 Then
                            ' A row that clears an earlier end date applies its new values once
                            ' the selected day reaches that old end. With PDeliveryEndYMD 300,
                            ' days 300 and later take the new values.
                            If OCR.Item("PDeliveryEndYMD") <= intSelectDay Then
                                sttInfo.intDeliveryStartYMD = OCR.Item("DeliveryStartYMD")
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                            End If
                        ElseIf OCR.Item("DeliveryStartYMD") > OCR.Item("DeliveryEndYMD") And OCR.Item("DeliveryEndYMD") <> 0 Then
                            ' When the row's start is after its own nonzero end, the previous
                            ' values are applied, unless the previous start also lies after that
                            ' end.
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryEndYMD") Then
                            Else
                                sttInfo.intMon = GS_NullToIIf(OCR.Item("PMon"), 0)
                                sttInfo.intTue = GS_NullToIIf(OCR.Item("PTue"), 0)
                                sttInfo.intWed = GS_NullToIIf(OCR.Item("PWed"), 0)
                                sttInfo.intThu = GS_NullToIIf(OCR.Item("PThu"), 0)
                                sttInfo.intFri = GS_NullToIIf(OCR.Item("PFri"), 0)
                                sttInfo.intSat = GS_NullToIIf(OCR.Item("PSat"), 0)
                                sttInfo.intSun = GS_NullToIIf(OCR.Item("PSun"), 0)
                                sttInfo.intDeliveryTypeID = OCR.Item("PDeliveryTypeID")
                                sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("PDeliveryTypeData"), "")
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                            End If
                        Else
                            ' Same date choice as for add-item rows: the new values apply from
                            ' DeliveryStartYMD on, and earlier days keep what previous rows set.
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryStartYMD") Then
                                If intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                Else
                                    If intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                        sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                                        sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                                        sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                                        sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                                        sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                                        sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                                        sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                                        sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                                        sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                                        sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                    End If
                                End If
                            Else
                                If OCR.Item("PDeliveryStartYMD") <= intSelectDay And intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intMon = GS_NullToIIf(OCR.Item("PMon"), 0)
                                    sttInfo.intTue = GS_NullToIIf(OCR.Item("PTue"), 0)
                                    sttInfo.intWed = GS_NullToIIf(OCR.Item("PWed"), 0)
                                    sttInfo.intThu = GS_NullToIIf(OCR.Item("PThu"), 0)
                                    sttInfo.intFri = GS_NullToIIf(OCR.Item("PFri"), 0)
                                    sttInfo.intSat = GS_NullToIIf(OCR.Item("PSat"), 0)
                                    sttInfo.intSun = GS_NullToIIf(OCR.Item("PSun"), 0)
                                    sttInfo.intDeliveryTypeID = OCR.Item("PDeliveryTypeID")
                                    sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("PDeliveryTypeData"), "")
                                    sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                                ElseIf OCR.Item("PDeliveryStartYMD") <= intSelectDay _
                                    And intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intMon = GS_NullToIIf(OCR.Item("Mon"), 0)
                                    sttInfo.intTue = GS_NullToIIf(OCR.Item("Tue"), 0)
                                    sttInfo.intWed = GS_NullToIIf(OCR.Item("Wed"), 0)
                                    sttInfo.intThu = GS_NullToIIf(OCR.Item("Thu"), 0)
                                    sttInfo.intFri = GS_NullToIIf(OCR.Item("Fri"), 0)
                                    sttInfo.intSat = GS_NullToIIf(OCR.Item("Sat"), 0)
                                    sttInfo.intSun = GS_NullToIIf(OCR.Item("Sun"), 0)
                                    sttInfo.intDeliveryTypeID = OCR.Item("DeliveryTypeID")
                                    sttInfo.strDeliveryTypeData = GS_NullToIIf(OCR.Item("DeliveryTypeData"), "")
                                    sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                End If
                            End If
                        End If
                    ElseIf OCR.Item("ActionID") = CON_MNU_CHANGE_PRICE Then
                        ' Price rows follow the multiply-row pattern but change only intPrice.
                        If bytAddNew = False And OCR.Item("AddNewFlg") > 2 Then
                        ElseIf OCR.Item("DeliveryStartYMD") > OCR.Item("DeliveryEndYMD") And OCR.Item("DeliveryEndYMD") <> 0 Then
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryEndYMD") Then
                            Else
                                ' Only the previous price is restored; weekday and type fields are
                                ' untouched by price rows.
                                sttInfo.intPrice = OCR.Item("PPrice")
                            End If
                        Else
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryStartYMD") Then
                                If intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                    ' For a selected day before the new start, the new price still
                                    ' applies when three conditions hold: the start equals the
                                    ' stored intSTartDay, the row has no end, and the previous
                                    ' stop end is 0 or not before the start.
                                    If intSTartDay = OCR.Item("DeliveryStartYMD") And OCR.Item("DeliveryEndYMD") = 0 And OCR.Item("PDeliveryStopEndYMD") = 0 Then
                                        sttInfo.intPrice = OCR.Item("Price")
                                    ElseIf intSTartDay = OCR.Item("DeliveryStartYMD") And OCR.Item("DeliveryEndYMD") = 0 And OCR.Item("DeliveryStartYMD") <= OCR.Item("PDeliveryStopEndYMD") Then
                                        sttInfo.intPrice = OCR.Item("Price")
                                    End If
                                ElseIf intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intPrice = OCR.Item("Price")
                                End If
                            Else
                                ' With the start moving forward, the price is chosen by date. The
                                ' last two tests reuse the intSTartDay rule for a day before the
                                ' previous start.
                                If OCR.Item("PDeliveryStartYMD") <= intSelectDay And intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intPrice = OCR.Item("PPrice")
                                ElseIf OCR.Item("PDeliveryStartYMD") <= intSelectDay And intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intPrice = OCR.Item("Price")
                                ElseIf intSTartDay = OCR.Item("DeliveryStartYMD") And OCR.Item("DeliveryEndYMD") = 0 And OCR.Item("PDeliveryStopEndYMD") = 0 Then
                                    sttInfo.intPrice = OCR.Item("Price")
                                ElseIf intSTartDay = OCR.Item("DeliveryStartYMD") And OCR.Item("DeliveryEndYMD") = 0 And OCR.Item("DeliveryStartYMD") <= OCR.Item("PDeliveryStopEndYMD") Then
                                    sttInfo.intPrice = OCR.Item("Price")
                                End If
                            End If
                        End If
                    ElseIf OCR.Item("ActionID") = CON_MNU_CHANGE_HOLIDAY Then
                        ' Holiday rows follow the same pattern and change only
                        ' intHolidayDeliveryTypeID.
                        If bytAddNew = False And OCR.Item("AddNewFlg") > 2 Then
                        ElseIf OCR.Item("DeliveryStartYMD") > OCR.Item("DeliveryEndYMD") And OCR.Item("DeliveryEndYMD") <> 0 Then
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryEndYMD") Then
                            Else
                                sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                            End If
                        Else
                            If OCR.Item("PDeliveryStartYMD") > OCR.Item("DeliveryStartYMD") Then
                                If intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                Else
                                    If intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                        sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                    End If
                                End If
                            Else
                                If OCR.Item("PDeliveryStartYMD") <= intSelectDay And intSelectDay < OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intHolidayDeliveryTypeID = OCR.Item("PHoliDayDeliveryTypeID")
                                ElseIf OCR.Item("PDeliveryStartYMD") <= intSelectDay And intSelectDay >= OCR.Item("DeliveryStartYMD") Then
                                    sttInfo.intHolidayDeliveryTypeID = OCR.Item("HoliDayDeliveryTypeID")
                                End If
                            End If
                        End If
                    End If
                Loop
                ' True once any history row exists, even if none applied to the selected day. In
                ' that case the product ids are the only fields changed.
                bytRet = True
            End If

        Catch ex As Exception
            Call GS_OkOnlyCriticalMSG(Err.Number & ":" & Err.Description)
            Call Err.Clear()
        Finally
            'リーダークローズ
            Call cDB.GS_DRClose(OCR)
            'クローズ
            Call cDB.GS_DBClose()
        End Try

        Return bytRet
    End Function

    ''' <summary>
    ''' Builds the client's course periods from TblClientCourseRireki and normalizes them into a
    ''' chain. Periods that start after their end are dropped. A period is also dropped when the
    ''' next one starts on or before its start. Each remaining period's end is then moved to the
    ''' next period's start. The array is replaced only when rows exist, and True means rows were
    ''' found and normalized.
    ''' </summary>
    Public Function PF_GetClientCourseInfo(ByVal intClientID As Integer, ByRef sttCourseInfo() As CourseRirekiInfo) As Boolean
        Dim strSQL As String = ""
        Dim cDB As New clsDB
        Dim OCR As Odbc.OdbcDataReader = Nothing
        Dim intMaxCnt As Integer = 0
        Dim bytRet As Boolean = False

        strSQL = " SELECT CourseID, CourseRirekiID, CourseStartYMD, CourseEndYMD "
        strSQL = strSQL & " FROM TblClientCourseRireki "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ClientID = " & intClientID
        strSQL = strSQL & " ORDER BY CourseRirekiID"

        If cDB.GF_DBOpen = False Then
            Return bytRet
        End If
        ' On a failed reader only the connection is closed here.
        If cDB.GF_DBReader(strSQL, OCR, CType(-1, CommandBehavior)) = False Then
            Call cDB.GS_DBClose()
            Return bytRet
        End If

        If OCR.HasRows Then
            ' Any array passed in is discarded before rows are appended.
            sttCourseInfo = Nothing
            intMaxCnt = 0
            Do While OCR.Read
                ' The array grows by one element per row, keeping the earlier elements.
                ReDim Preserve sttCourseInfo(intMaxCnt)
                With sttCourseInfo(intMaxCnt)
                    ' The shop id is fixed at 1 for every period.
                    .intShopID = 1
                    .intDeliveryID = OCR.Item("CourseID")
                    .intRirekiID = OCR.Item("CourseRirekiID")
                    .intStartYMD = OCR.Item("CourseStartYMD")
                    ' A missing end date becomes 99999999, so an open period outlasts any real end
                    ' date in comparisons.
                    .intEndYMD = GS_NullToIIf(OCR.Item("CourseEndYMD"), 99999999)
                End With
                intMaxCnt += 1
            Loop

            Call cDB.GS_DRClose(OCR)
            Call cDB.GS_DBClose()

            If sttCourseInfo Is Nothing Then
            Else
                '開始日 > 終了日がある場合はそのコースは無視して、調査を開始する
                intMaxCnt = sttCourseInfo.Length - 1
                ' Scans from last to first, so shifting later entries left never skips an entry
                ' not yet visited. Example: periods (100, open) and (150, 120) lose the second
                ' one, which ends before it starts.
                Do Until intMaxCnt < 0
                    If sttCourseInfo(intMaxCnt).intStartYMD > sttCourseInfo(intMaxCnt).intEndYMD Then
                        sttCourseInfo(intMaxCnt) = Nothing
                        ' Shifts the later entries down one place; the array then shrinks by one.
                        For i = intMaxCnt + 1 To sttCourseInfo.Length - 1
                            sttCourseInfo(i - 1).intShopID = sttCourseInfo(i).intShopID
                            sttCourseInfo(i - 1).intDeliveryID = sttCourseInfo(i).intDeliveryID
                            sttCourseInfo(i - 1).intRirekiID = sttCourseInfo(i).intRirekiID
                            sttCourseInfo(i - 1).intStartYMD = sttCourseInfo(i).intStartYMD
                            sttCourseInfo(i - 1).intEndYMD = sttCourseInfo(i).intEndYMD
                        Next
                        ' A single-element array is not shrunk, so its cleared entry stays in
                        ' place with zero values.
                        If sttCourseInfo.Length > 1 Then
                            ReDim Preserve sttCourseInfo(sttCourseInfo.Length - 2)
                        End If
                    End If
                    intMaxCnt -= 1
                Loop
                '日付が重複している場合、コースIDが同じ場合はコースIDは無視する。
                '終了日が設定されていない→終わっていない
                '同じ開始日の場合は履歴IDが大きい方を採用
                intMaxCnt = sttCourseInfo.Length - 2
                ' Each entry is compared with its successor and dropped when its start date is not
                ' earlier than the successor's. Example: starts 100, 100 and 200 keep only the
                ' second and third entries.
                Do Until intMaxCnt < 0
                    If sttCourseInfo(intMaxCnt).intStartYMD > sttCourseInfo(intMaxCnt + 1).intStartYMD Or _
                            (sttCourseInfo(intMaxCnt).intStartYMD = sttCourseInfo(intMaxCnt + 1).intStartYMD And _
                            sttCourseInfo(intMaxCnt).intDeliveryID = sttCourseInfo(intMaxCnt).intDeliveryID) Then
                        sttCourseInfo(intMaxCnt) = Nothing
                        For i = intMaxCnt + 1 To sttCourseInfo.Length - 1
                            sttCourseInfo(i - 1).intShopID = sttCourseInfo(i).intShopID
                            sttCourseInfo(i - 1).intDeliveryID = sttCourseInfo(i).intDeliveryID
                            sttCourseInfo(i - 1).intRirekiID = sttCourseInfo(i).intRirekiID
                            sttCourseInfo(i - 1).intStartYMD = sttCourseInfo(i).intStartYMD
                            sttCourseInfo(i - 1).intEndYMD = sttCourseInfo(i).intEndYMD
                        Next
                        If sttCourseInfo.Length > 1 Then
                            ReDim Preserve sttCourseInfo(sttCourseInfo.Length - 2)
                        End If
                    End If
                    intMaxCnt -= 1
                Loop

                '終了日の修正
                For intMaxCnt = 0 To sttCourseInfo.Length - 2
                    ' Chains the periods: with starts 100 and 200, the first period's end becomes
                    ' 200. The last period keeps its own end, which is 99999999 if open.
                    If sttCourseInfo(intMaxCnt).intEndYMD <> sttCourseInfo(intMaxCnt + 1).intStartYMD Then
                        sttCourseInfo(intMaxCnt).intEndYMD = sttCourseInfo(intMaxCnt + 1).intStartYMD
                    End If
                Next

                bytRet = True
            End If
        Else
            ' No rows means False, and sttCourseInfo keeps whatever the caller passed.
            Call cDB.GS_DRClose(OCR)
            Call cDB.GS_DBClose()

        End If

        Return bytRet
    End Function
    ''' <summary>
    ''' Finds the course in effect on intSelectDay from an array built by PF_GetClientCourseInfo,
    ''' which must hold at least one entry. Example: with course 5 over 100–200 and course 8 from
    ''' 200 with no end, day 200 gives 8. Day 50 matches nothing and falls back to the first entry's
    ''' course 5. Always returns True.
    ''' </summary>
    Public Function PF_CheckClientCourse(ByVal intSelectDay As Integer, ByVal sttCourseInfo() As CourseRirekiInfo, ByRef intPrevDeliveryID As Integer) As Boolean
        Dim intMaxCnt As Integer = 0
        Dim bytRet As Boolean = False

        intPrevDeliveryID = 0
        intMaxCnt = sttCourseInfo.Length - 1
        ' Walks from last to first, so when ranges overlap, the earliest matching entry is the one
        ' kept.
        Do Until intMaxCnt < 0
            ' The start is included and the end excluded, matching the chained ends set by
            ' PF_GetClientCourseInfo.
            If sttCourseInfo(intMaxCnt).intStartYMD <= intSelectDay And intSelectDay < sttCourseInfo(intMaxCnt).intEndYMD Then
                intPrevDeliveryID = sttCourseInfo(intMaxCnt).intDeliveryID
            End If
            intMaxCnt -= 1
        Loop
        ' No match, or a match whose course id is 0, falls back to the first period's course.
        If intPrevDeliveryID = 0 Then
            intPrevDeliveryID = sttCourseInfo(0).intDeliveryID
        End If
        bytRet = True
        Return bytRet
    End Function

End Module
