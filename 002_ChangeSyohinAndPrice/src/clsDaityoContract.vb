' Keeps every delivery contract of one client in memory as an array of usrContract rows, loads
' them from TblContract or the V_GetContract view, and writes edits back as INSERT, UPDATE and
' DELETE statements. Rows are reached in three ways: parameterless properties use the cursor
' p_intDataInx, Integer overloads take an array position, and String overloads look up a contract
' ID through PF_IDSearch. Setters that track changes raise the row's blnChangeFlg, most of them
' only when the value differs and Add mode is off. Save turns flagged rows into statements, then
' runs the deletes queued by DeleteContract and hands history work to p_clsRireki. The usual order
' is Clear, GetContract, positioning with SetKeyID or FirstData and NextData, edits, then Save
' with the caller's clsDB; history display goes through GS_ViewRireki or GS_ViewSpotLog and then
' the Rireki and Spot read properties.
Imports System.Data.Odbc

Public Class clsDaityoContract

    ''' <summary>
    ''' TYPE_FLG_SPOT and TYPE_FLG_NOMAL are compared as text against strSpotFlg. SpotCount,
    ''' NotSpotCount and CheckSpot test for exactly "1", while Save tests for exactly "0". A flag
    ''' holding other text, such as "2", therefore counts as not spot in NotSpotCount but is still
    ''' sent to the spot log by Save.
    ''' </summary>
    Private Const TYPE_FLG_SPOT As String = "1"
    Private Const TYPE_FLG_NOMAL As String = "0"

    ''' <summary>
    ''' Client the rows belong to. GetContract sets it only after its reader opens, and Clear resets
    ''' it to 0. Save, GS_ViewRireki and GS_ViewSpotLog pass it on to p_clsRireki, so history work
    ''' for a client needs it set first.
    ''' </summary>
    Private p_intClientID As Integer
    ''' <summary>
    ''' Contract rows; only indexes 0 to p_intDataCnt - 1 are live. After DeleteContract the array
    ''' keeps one spare trailing slot, so every loop here runs to p_intDataCnt rather than to the
    ''' array length. The array stays Nothing until the first Add, and Clear sets it back to
    ''' Nothing.
    ''' </summary>
    Private p_usrChild() As usrContract
    ''' <summary>
    ''' Cursor row for the parameterless properties. Add moves it to the new row, SetKeyID to a
    ''' found contract, NextData forward and FirstData back to 0; DeleteContract and Clear reset it
    ''' to 0. Nothing here checks it against p_intDataCnt when it is read, so keeping it inside the
    ''' live rows is up to the caller.
    ''' </summary>
    Private p_intDataInx As Integer
    Private p_intDataCnt As Integer

    ''' <summary>
    ''' Copies of rows removed by DeleteContract whose contract ID is positive, with p_intDelDataCnt
    ''' as their count. Save builds one DELETE per copy through PF_Delete. Only Clear empties this
    ''' list, so a second Save without Clear builds the same DELETE statements again.
    ''' </summary>
    Private p_usrDelContract() As usrContract
    Private p_intDelDataCnt As Integer

    ''' <summary>
    ''' History helper, created once in New and kept for the life of the object. Clear and Save call
    ''' its Clear instead of replacing it, and all the history, log and Spot read properties forward
    ''' to it.
    ''' </summary>
    Private p_clsRireki As clsDaityoContractRireki

    Private p_strChangeTime() As String
    Private p_strItemName() As String
    Private p_strChangeInfo() As String

    Private p_decPrice() As Decimal
    Private p_intItemCnt() As Integer
    Private p_intItemRecord() As Integer
    Private p_intItemCD() As Integer
    Private p_intItemSubCD() As Integer

    '更新時の移送前項目の上書きを防ぐためのフラグ
    Private p_blnADDFlg As Boolean

    ''' <summary>
    ''' One contract row. Because it is a Structure, it is copied on assignment: DeleteContract's
    ''' copy into p_usrDelContract and the swaps in PS_SortContract move whole rows, and a property
    ''' must write through p_usrChild(index) for a change to stick. A fresh row has every field at
    ''' its default value, including a contract ID of 0, which Save reads as a row not yet inserted.
    ''' </summary>
    Private Structure usrContract
        Dim intContractID As Integer '契約ID
        Dim dteChangeTime As DateTime '変更日時
        Dim intMon As Integer '月曜日
        Dim intTue As Integer '火曜日
        Dim intWed As Integer '水曜日
        Dim intThu As Integer '木曜日
        Dim intFri As Integer '金曜日
        Dim intSat As Integer '土曜日
        Dim intSun As Integer '日曜日
        ''' <summary>
        ''' Held as text although SpotFlg exposes enuSpot. Assigning an enuSpot stores its number as
        ''' text, so enuSpot.Spot stores "1", matching TYPE_FLG_SPOT. PS_SortContract converts this
        ''' field with CInt and DeleteContract with CDbl, so those paths need numeric text here.
        ''' </summary>
        Dim strSpotFlg As String 'スポット便フラグ
        Dim intPattern As Integer 'パターン区分
        Dim strPatternData As String '周期データ
        Dim intHolidayType As Integer '祭日休日区分
        Dim intDeliveryKBN As Integer '配達種別 ※スポットの種類(0:Nomal 1:Spot)
        Dim intDeliveryID As Integer '配達ID
        Dim intEmployeeID As Integer '配達社員ID
        Dim strEmployeeCD As String '配達社員コード
        Dim strEmployeeName As String '配達社員名
        Dim dteStartYMD As DateTime '契約開始年月日
        Dim dteEndYMD As DateTime '契約終了年月日
        Dim dteRestStartYMD As DateTime '休止開始年月日
        Dim dteRestEndYMD As DateTime '休止終了年月日
        Dim decPrice As Decimal '単価
        Dim strSyohinName As String '商品名
        Dim strSyohinNameR As String '商品名(カナ)
        Dim intSyohinID As Integer '商品ID
        Dim intRecordID As Integer 'レコードID
        Dim strSyohinCD As String '商品コード
        Dim intSyohinEdaID As Integer '商品枝ID
        Dim strSyohinEdaCD As String '商品枝コード
        Dim dteSpotYMD As DateTime '納品年月日
        Dim intItemCnt As Integer '商品数
        Dim intTaxKbn As Integer '税区分
        ''' <summary>
        ''' Neither GetContract overload loads this field and neither SQL builder writes it, so it
        ''' stays 0 unless set through RenkeiID. While it is 0, the RenkeiID getters return
        ''' intContractID instead.
        ''' </summary>
        Dim intRenkeiID As Integer '連携ID 2020/7/7 Ver:20.24.00
        '更新要素
        Dim blnChangeFlg As Boolean 'データ変更フラグ
        Dim blnDeleteFlg As Boolean '削除フラグ
        Dim blnItemChangeFlg As Boolean
    End Structure

    Private Enum week
        Mon = 0
        Tue = 1
        Wed = 2
        Thu = 3
        Fri = 4
        Sat = 5
        Sun = 6
    End Enum
    ''' <summary>
    ''' Public values for SpotFlg. Converted to text they give "0" and "1", the same strings as
    ''' TYPE_FLG_NOMAL and TYPE_FLG_SPOT, which is what keeps SpotFlg and the string checks in
    ''' agreement.
    ''' </summary>
    Public Enum enuSpot
        Nomal = 0
        Spot = 1
    End Enum
    ''' <summary>
    ''' The numbers 0 to 3 are the values that ViewHolidayType turns into labels: 0 gives an empty
    ''' string, and 1, 2 and 3 each give a fixed label.
    ''' </summary>
    Public Enum enuHolidayDelivery
        NothingSet = 0
        None = 1
        Front = 2
        Rear = 3
    End Enum

    ''' <summary>
    ''' Leaves p_usrChild as Nothing. Any row property read or written before the first Add, or
    ''' before a GetContract that returned rows, therefore throws a NullReferenceException.
    ''' </summary>
    Sub New()
        p_clsRireki = New clsDaityoContractRireki()
        p_blnADDFlg = False
        p_intDataInx = 0
        p_intDataCnt = 0
    End Sub
    ''' <summary>
    ''' 顧客IDの設定
    ''' </summary>
    ''' <value>顧客ID</value>
    ''' <returns>顧客ID</returns>
    ''' <remarks></remarks>
    Public Property ClientID() As Integer
        Get
            Return p_intClientID
        End Get
        Set(ByVal Value As Integer)
            ' Setting the client alone loads nothing; GetContract overwrites this value once its
            ' reader opens.
            p_intClientID = Value
        End Set
    End Property
    ''' <summary>
    ''' 商品IDの設定
    ''' </summary>
    ''' <value>商品ID</value>
    ''' <returns>商品ID</returns>
    ''' <remarks></remarks>
    Public Property SyohinID() As String
        Get
            ' The Integer field is returned through a String property, so 25 comes back as "25".
            ' Like every parameterless property, this acts on the cursor row, which SetKeyID, Add,
            ' or FirstData and NextData must have positioned first.
            Return p_usrChild(p_intDataInx).intSyohinID
        End Get
        Set(ByVal Value As String)
            ' The String value goes through CInt, so empty or non-numeric text throws
            ' InvalidCastException. Syo_ID is written by PF_Insert and PF_Update.
            p_usrChild(p_intDataInx).intSyohinID = CInt(Value)
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 商品IDの設定
    ''' </summary>
    ''' <value>商品ID</value>
    ''' <returns>商品ID</returns>
    ''' <remarks></remarks>
    Public Property SyohinID(ByVal intInx As Integer) As String
        Get
            ' The Integer overloads take an array position from 0 to DataCount - 1, not a contract
            ' ID. To address a contract by its ID, use SetKeyID or the String overloads, which
            ' search by ID.
            Return p_usrChild(intInx).intSyohinID
        End Get
        Set(ByVal Value As String)
            p_usrChild(intInx).intSyohinID = CInt(Value)
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' レコードIDの設定
    ''' </summary>
    ''' <value>商品レコードID</value>
    ''' <returns>商品レコードID</returns>
    ''' <remarks></remarks>
    Public Property SyohinRecordID() As String
        Get
            ' Same String-to-Integer handling as SyohinID: the setter runs CInt on the text and
            ' marks the row changed. Neither PF_Insert nor PF_Update writes intRecordID;
            ' GetContract fills it from Syo_Record_ID.
            Return p_usrChild(p_intDataInx).intRecordID
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).intRecordID = CInt(Value)
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' レコードIDの設定
    ''' </summary>
    ''' <value>商品レコードID</value>
    ''' <returns>商品レコードID</returns>
    ''' <remarks></remarks>
    Public Property SyohinRecordID(ByVal intInx As Integer) As String
        Get
            Return p_usrChild(intInx).intRecordID
        End Get
        Set(ByVal Value As String)
            p_usrChild(intInx).intRecordID = CInt(Value)
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 商品枝IDの設定
    ''' </summary>
    ''' <value>商品枝ID</value>
    ''' <returns>商品枝ID</returns>
    ''' <remarks></remarks>
    Public Property SyohinEdaID() As String
        Get
            ' Marks the row changed on every set, but the SQL builders write only Syo_ID for the
            ' product, so intSyohinEdaID changes in memory only. GetContract reloads it from
            ' Syo_EdaID.
            Return p_usrChild(p_intDataInx).intSyohinEdaID
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).intSyohinEdaID = CInt(Value)
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 商品枝IDの設定
    ''' </summary>
    ''' <value>商品枝ID</value>
    ''' <returns>商品枝ID</returns>
    ''' <remarks></remarks>
    Public Property SyohinEdaID(ByVal intInx As Integer) As String
        Get
            Return p_usrChild(intInx).intSyohinEdaID
        End Get
        Set(ByVal Value As String)
            p_usrChild(intInx).intSyohinEdaID = CInt(Value)
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 契約IDの設定
    ''' </summary>
    ''' <value>契約ID</value>
    ''' <returns>契約ID</returns>
    ''' <remarks></remarks>
    Public Property ContractID() As Integer
        Get
            ' Save picks INSERT for a row whose contract ID is 0 or less and UPDATE otherwise.
            ' Giving a new row a positive ID here therefore makes Save update that ID instead of
            ' inserting a row. PF_IDSearch and every String overload also search on this value.
            Return p_usrChild(p_intDataInx).intContractID
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intContractID = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 契約IDの設定
    ''' </summary>
    ''' <value>契約ID</value>
    ''' <returns>契約ID</returns>
    ''' <remarks></remarks>
    Public Property ContractID(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intContractID
        End Get
        Set(ByVal Value As Integer)
            ' Marks the row at this position changed whatever the value; Save's INSERT-or-UPDATE
            ' choice then depends on the ID stored here.
            p_usrChild(intInx).intContractID = Value
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 配達IDの設定
    ''' </summary>
    ''' <value>配達ID</value>
    ''' <returns>配達ID</returns>
    ''' <remarks></remarks>
    Public Property DeliveryID() As Integer
        Get
            ' Neither DeliveryID setter raises blnChangeFlg, neither SQL builder writes
            ' intDeliveryID, and GetContract does not load it, so the value exists only in memory
            ' for the current rows.
            Return p_usrChild(p_intDataInx).intDeliveryID
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intDeliveryID = Value
        End Set
    End Property
    ''' <summary>
    ''' 配達IDの設定
    ''' </summary>
    ''' <value>配達ID</value>
    ''' <returns>配達ID</returns>
    ''' <remarks></remarks>
    Public Property DeliveryID(ByVal strID As String) As Integer
        Get
            ' The String overloads pass strID to PF_IDSearch, which takes an Integer, so the text
            ' is converted implicitly. "57" finds contract 57, non-numeric text throws
            ' InvalidCastException, and an ID that is not loaded returns -1, so p_usrChild(-1)
            ' throws IndexOutOfRangeException.
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intDeliveryID
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).intDeliveryID = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the weekday, date and price setters, the EmployeeID setters mark the row changed
    ''' whatever the value, even in Add mode. Both SQL builders write the ID to the EmployeeID
    ''' column, while EmployeeCD and EmployeeName come only from the employee columns that
    ''' GetContract reads.
    ''' </summary>
    Public Property EmployeeID() As Integer
        Get
            Return p_usrChild(p_intDataInx).intEmployeeID
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intEmployeeID = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 配達社員IDの設定
    ''' </summary>
    ''' <value>配達社員ID</value>
    ''' <returns>配達社員ID</returns>
    ''' <remarks></remarks>
    Public Property EmployeeID(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intEmployeeID
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(intInx).intEmployeeID = Value
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 配達社員IDの設定
    ''' </summary>
    ''' <value>配達社員ID</value>
    ''' <returns>配達社員ID</returns>
    ''' <remarks></remarks>
    Public Property EmployeeID(ByVal strID As String) As Integer
        Get
            ' Looks the contract up by ID on each call, for both get and set, under the same
            ' conversion and missing-ID rules as the other String overloads.
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intEmployeeID
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).intEmployeeID = Value
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 配達社員コードの設定
    ''' </summary>
    ''' <value>配達社員コード</value>
    ''' <returns>配達社員コード</returns>
    ''' <remarks></remarks>
    Public Property EmployeeCD() As String
        Get
            ' Marks the row changed, but no SQL here writes the code. Changing it alone makes Save
            ' rewrite the row with its other columns unchanged; the stored employee is set through
            ' EmployeeID.
            Return p_usrChild(p_intDataInx).strEmployeeCD
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strEmployeeCD = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 配達社員名の設定
    ''' </summary>
    ''' <value>配達社員名</value>
    ''' <returns>配達社員名</returns>
    ''' <remarks></remarks>
    Public Property EmployeeName() As String
        Get
            ' Same as EmployeeCD: a display value loaded from Emp_NickName that raises the change
            ' flag but never appears in the INSERT or UPDATE text.
            Return p_usrChild(p_intDataInx).strEmployeeName
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strEmployeeName = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' データのキーとなるIDをセット
    ''' </summary>
    ''' <param name="intID">データを特定するID</param>
    ''' <remarks></remarks>
    Public Sub SetKeyID(ByVal intID As Integer)
        ' The only lookup here that reports a missing ID: PF_IDSearch gives -1, and an
        ' ArgumentException is thrown before the cursor moves, so a failed call leaves the cursor
        ' where it was. Duplicate IDs resolve to the first match, and every unsaved row has ID 0.
        Dim intInx As Integer
        intInx = PF_IDSearch(intID)
        If intInx = -1 Then Throw New ArgumentException()
        p_intDataInx = intInx
    End Sub
    ''予備''
    Public Property RenkeiID() As Integer
        Get
            ' A stored 0 falls back to the contract ID. A row with contract ID 120 and no RenkeiID
            ' set returns 120; after RenkeiID = 7 it returns 7. Setting 0 again restores the
            ' fallback.
            If p_usrChild(p_intDataInx).intRenkeiID = 0 Then
                Return p_usrChild(p_intDataInx).intContractID
            Else
                Return p_usrChild(p_intDataInx).intRenkeiID
            End If
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intRenkeiID = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    Public Property RenkeiID(ByVal intInx As Integer) As Integer
        Get
            ' Same fallback as the cursor version, applied to the row at array position intInx.
            If p_usrChild(intInx).intRenkeiID = 0 Then
                Return p_usrChild(intInx).intContractID
            Else
                Return p_usrChild(intInx).intRenkeiID
            End If
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(intInx).intRenkeiID = Value
            p_usrChild(intInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 契約更新時にアイテムの変動があればTrue(真)にします
    ''' </summary>
    ''' <value>変更フラグ</value>
    ''' <returns>変更フラグ</returns>
    ''' <remarks></remarks>
    Public Property ItemChangeFlg() As Boolean
        Get
            ' Reads the per-row flag of the cursor row. This is separate from ChangeItemFLG, which
            ' forwards to p_clsRireki.
            Return p_usrChild(p_intDataInx).blnItemChangeFlg
        End Get
        Set(ByVal Value As Boolean)
            ' True marks only the current row. False clears every loaded row and then row 0.
            ' With no rows loaded the loop is empty and the Nothing check keeps row 0
            ' from being touched.
            If Value = True Then
                p_usrChild(p_intDataInx).blnItemChangeFlg = Value
            Else
                For i As Integer = 0 To p_intDataCnt - 1
                    p_usrChild(i).blnItemChangeFlg = Value
                Next
                If p_usrChild Is Nothing = False Then
                    ' After every row has been deleted, p_intDataCnt is 0 but the array still
                    ' holds one spare slot. In that case the loop above does nothing and this line
                    ' clears that slot.
                    p_usrChild(0).blnItemChangeFlg = Value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' 契約の月曜日の設定・取得
    ''' </summary>
    ''' <value>月曜日</value>
    ''' <returns>月曜日</returns>
    ''' <remarks></remarks>
    Public Property Mon() As Integer
        Get
            ' Weekday values are plain integers, stored as loaded or set. StrMon displays them,
            ' and both SQL builders write them to the Mon column.
            Return p_usrChild(p_intDataInx).intMon
        End Get
        Set(ByVal Value As Integer)
            ' Change tracking for the comparing setters, with Add mode off: a row loaded with Mon
            ' 2 stays unflagged when set to 2 and is flagged when set to 3. Setting it back to 2
            ' does not clear the flag; only Save resets blnChangeFlg. In Add mode nothing is
            ' flagged.
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intMon Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intMon = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の月曜日の設定・取得
    ''' </summary>
    ''' <value>月曜日</value>
    ''' <returns>月曜日</returns>
    ''' <remarks></remarks>
    Public Property Mon(ByVal strID As String) As Integer
        Get
            ' Looks up the contract ID on every call, with the same conversion and missing-ID
            ' rules as the other String overloads.
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intMon
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intMon Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intMon = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の月曜日の設定・取得
    ''' </summary>
    ''' <value>月曜日</value>
    ''' <returns>月曜日</returns>
    ''' <remarks></remarks>
    Public Property Mon(ByVal intInx As Integer) As Integer
        Get
            ' Overload resolution decides the meaning: Mon(3) with an Integer reads array position
            ' 3, while Mon("3") with a String finds contract ID 3. A contract ID held in an
            ' Integer variable therefore addresses a position, not that contract.
            Return p_usrChild(intInx).intMon
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intMon Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intMon = Value
        End Set
    End Property
    ''' <summary>
    ''' 月曜日の配達数取得
    ''' </summary>
    ''' <value>月曜日配達数</value>
    ''' <returns>月曜日配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrMon() As String
        Get
            ' A count of 0 shows as an empty string, so grid cells stay blank; any other value is
            ' converted implicitly to text, so 2 becomes "2".
            If p_usrChild(p_intDataInx).intMon = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intMon
        End Get
    End Property
    ''' <summary>
    ''' 月曜日の配達数取得
    ''' </summary>
    ''' <value>月曜日配達数</value>
    ''' <returns>月曜日配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrMon(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            ' Same blank-for-zero rule as StrMon, applied to the row found by contract ID.
            If p_usrChild(intInx).intMon = 0 Then Return ""
            Return p_usrChild(intInx).intMon
        End Get
    End Property
    ''' <summary>
    ''' 契約のの火曜日の設定・取得
    ''' </summary>
    ''' <value>火曜日</value>
    ''' <remarks></remarks>
    Public Property Tue() As Integer
        Get
            ' Tuesday follows the same pattern as Monday: a cursor getter, comparing setters that
            ' respect Add mode, and the Tue column in both SQL builders.
            Return p_usrChild(p_intDataInx).intTue
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intTue Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intTue = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約のの火曜日の設定・取得
    ''' </summary>
    ''' <value>火曜日</value>
    ''' <remarks></remarks>
    Public Property Tue(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intTue
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            ' The lookup happens before the comparison, so an unknown ID throws before the change
            ' flag or the value is touched.
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intTue Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intTue = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約のの火曜日の設定・取得
    ''' </summary>
    ''' <value>火曜日</value>
    ''' <remarks></remarks>
    Public Property Tue(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intTue
        End Get
        Set(ByVal Value As Integer)
            ' Position-based setter. The flag is raised on the row at intInx, not on the cursor
            ' row, and the cursor does not move.
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intTue Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intTue = Value
        End Set
    End Property
    ''' <summary>
    ''' 火曜日の配達数取得
    ''' </summary>
    ''' <value>火曜日配達数</value>
    ''' <returns>火曜日配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrTue() As String
        Get
            ' Zero shows as an empty string; other counts show as their digits.
            If p_usrChild(p_intDataInx).intTue = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intTue
        End Get
    End Property
    ''' <summary>
    ''' 火曜日の配達数取得
    ''' </summary>
    ''' <value>火曜日配達数</value>
    ''' <returns>火曜日配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrTue(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intTue = 0 Then Return ""
            Return p_usrChild(intInx).intTue
        End Get
    End Property
    ''' <summary>
    ''' 契約水曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Wed() As Integer
        Get
            ' Wednesday mirrors Monday and Tuesday. Its value goes to the Wed column in PF_Insert
            ' and PF_Update and is read back from Wed in GetContract.
            Return p_usrChild(p_intDataInx).intWed
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intWed Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intWed = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約水曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Wed(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intWed
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intWed Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intWed = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約水曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Wed(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intWed
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intWed Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intWed = Value
        End Set
    End Property
    ''' <summary>
    ''' 水曜日の配達数の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>水曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrWed() As String
        Get
            ' Blank for 0, otherwise the digits, on the cursor row.
            If p_usrChild(p_intDataInx).intWed = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intWed
        End Get
    End Property
    ''' <summary>
    ''' 水曜日の配達数の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>水曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrWed(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intWed = 0 Then Return ""
            Return p_usrChild(intInx).intWed
        End Get
    End Property
    ''' <summary>
    ''' 契約の木曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Thu() As Integer
        Get
            ' Thursday follows the same getter and comparing-setter rules; the Thu column carries
            ' it to and from the database.
            Return p_usrChild(p_intDataInx).intThu
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intThu Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intThu = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の木曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Thu(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intThu
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intThu Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intThu = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の木曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Thu(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intThu
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intThu Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intThu = Value
        End Set
    End Property
    ''' <summary>
    ''' 木曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>1:配達日 0:配達無し</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrThu() As String
        Get
            ' Returns an empty string for 0 and the stored count as text otherwise, so 1 shows as
            ' "1" and 2 as "2".
            If p_usrChild(p_intDataInx).intThu = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intThu
        End Get
    End Property
    ''' <summary>
    ''' 木曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>1:配達日 0:配達無し</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrThu(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intThu = 0 Then Return ""
            Return p_usrChild(intInx).intThu
        End Get
    End Property
    ''' <summary>
    ''' 契約の金曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Fri() As Integer
        Get
            ' Friday has the same three access paths (cursor, contract ID, position) and the same
            ' change rules as the other weekdays.
            Return p_usrChild(p_intDataInx).intFri
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intFri Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intFri = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の金曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Fri(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intFri
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intFri Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intFri = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の金曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Fri(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intFri
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intFri Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intFri = Value
        End Set
    End Property
    ''' <summary>
    ''' 金曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrFri() As String
        Get
            ' Blank for 0, otherwise the count as text.
            If p_usrChild(p_intDataInx).intFri = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intFri
        End Get
    End Property
    ''' <summary>
    ''' 金曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrFri(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intFri = 0 Then Return ""
            Return p_usrChild(intInx).intFri
        End Get
    End Property
    ''' <summary>
    ''' 契約の土曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Sat() As Integer
        Get
            ' Saturday, like the other weekdays, is loaded from and saved to its own column, Sat.
            Return p_usrChild(p_intDataInx).intSat
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intSat Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intSat = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の土曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Sat(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intSat
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intSat Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intSat = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の土曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Sat(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intSat
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intSat Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intSat = Value
        End Set
    End Property
    ''' <summary>
    ''' 土曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>土曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrSat() As String
        Get
            ' Blank for 0, otherwise the count as text, on the cursor row only.
            If p_usrChild(p_intDataInx).intSat = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intSat
        End Get
    End Property
    ''' <summary>
    ''' 土曜日の配達数取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>土曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrSat(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intSat = 0 Then Return ""
            Return p_usrChild(intInx).intSat
        End Get
    End Property
    ''' <summary>
    ''' 契約の日曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sun() As Integer
        Get
            ' Sunday completes the seven weekday counts that the SQL builders write column by
            ' column and GetContract reads back the same way.
            Return p_usrChild(p_intDataInx).intSun
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intSun Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intSun = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の日曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sun(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intSun
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intSun Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intSun = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の日曜日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sun(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intSun
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intSun Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intSun = Value
        End Set
    End Property
    ''' <summary>
    ''' 日曜日の配達数の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>日曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrSun() As String
        Get
            ' Zero shows as blank; any other count shows as its digits.
            If p_usrChild(p_intDataInx).intSun = 0 Then Return ""
            Return p_usrChild(p_intDataInx).intSun
        End Get
    End Property
    ''' <summary>
    ''' 日曜日の配達数の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>日曜日の配達数</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StrSun(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_usrChild(intInx).intSun = 0 Then Return ""
            Return p_usrChild(intInx).intSun
        End Get
    End Property
    ''' <summary>
    ''' 契約の商品コードの設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinCD() As String
        Get
            ' The product code setters raise no change flag, and no SQL here writes strSyohinCD.
            ' GetContract fills it from Syo_CD of the joined product, so a contract's product is
            ' changed through SyohinID.
            Return p_usrChild(p_intDataInx).strSyohinCD
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strSyohinCD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品コードの設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinCD(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strSyohinCD
        End Get
        Set(ByVal Value As String)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).strSyohinCD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品枝コードの設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinEdaCD() As String
        Get
            ' Display value loaded from Branch_CD. Like SyohinCD, it is neither tracked as a
            ' change nor saved.
            Return p_usrChild(p_intDataInx).strSyohinEdaCD
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strSyohinEdaCD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品枝コードの設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinEdaCD(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strSyohinEdaCD
        End Get
        Set(ByVal Value As String)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).strSyohinEdaCD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品名の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinName() As String
        Get
            ' Loaded from Syo_Name. Setting it changes only the in-memory row: there is no change
            ' flag and no column in the SQL.
            Return p_usrChild(p_intDataInx).strSyohinName
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strSyohinName = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品名の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinName(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strSyohinName
        End Get
        Set(ByVal Value As String)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).strSyohinName = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品名（カナ）の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinNameR() As String
        Get
            ' Loaded from Syo_NickName; in memory only, like SyohinName.
            Return p_usrChild(p_intDataInx).strSyohinNameR
        End Get
        Set(ByVal Value As String)
            p_usrChild(p_intDataInx).strSyohinNameR = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の商品名（カナ）の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SyohinNameR(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strSyohinNameR
        End Get
        Set(ByVal Value As String)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).strSyohinNameR = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StartYMD() As Date
        Get
            ' Delivery start date, written as DeliveryStartYMD after GF_DateToInt converts it in
            ' ChangeYYYYMMDD mode. The setters compare and flag like the weekday setters.
            Return p_usrChild(p_intDataInx).dteStartYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).dteStartYMD Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).dteStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StartYMD(ByVal strID As String) As Date
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).dteStartYMD
        End Get
        Set(ByVal Value As Date)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteStartYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StartYMD(ByVal intInx As Integer) As Date
        Get
            Return p_usrChild(intInx).dteStartYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteStartYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の開始年月日の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>文字列に変換された開始年月日</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewStartYMD() As String
        Get
            ' Uses a two-digit year, month and day. Unlike ViewEndYMD there is no Nothing check,
            ' so a row that still holds the default Date value is formatted rather than shown
            ' blank.
            Return Format(p_usrChild(p_intDataInx).dteStartYMD, "yy/MM/dd")
        End Get
    End Property
    ''' <summary>
    ''' 契約の終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property EndYMD() As Date
        Get
            ' End date, saved as DeliveryEndYMD. GetContract's ORDER BY sorts on this column
            ' first, but PS_SortContract rearranges the rows afterwards.
            Return p_usrChild(p_intDataInx).dteEndYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).dteEndYMD Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).dteEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property EndYMD(ByVal strID As String) As Date
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).dteEndYMD
        End Get
        Set(ByVal Value As Date)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteEndYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property EndYMD(ByVal intInx As Integer) As Date
        Get
            Return p_usrChild(intInx).dteEndYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteEndYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の終了年月日を文字列で取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>文字列に変換された終了年月日</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewEndYMD() As String
        Get
            ' Nothing compares equal to the default Date value, so a row whose end date was never
            ' set shows an empty string instead of a formatted date.
            If p_usrChild(p_intDataInx).dteEndYMD = Nothing Then Return ""
            Return Format(p_usrChild(p_intDataInx).dteEndYMD, "yy/MM/dd")
        End Get
    End Property
    ''' <summary>
    ''' スポット便納品年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotYMD() As Date
        Get
            ' Delivery date of a spot contract. After loading, PS_SortContract orders the spot
            ' rows by this field, newest first.
            Return p_usrChild(p_intDataInx).dteSpotYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).dteSpotYMD Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).dteSpotYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' スポット便納品年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotYMD(ByVal strID As String) As Date
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).dteSpotYMD
        End Get
        Set(ByVal Value As Date)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteSpotYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteSpotYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' スポット便納品年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotYMD(ByVal intInx As Integer) As Date
        Get
            Return p_usrChild(intInx).dteSpotYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteSpotYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteSpotYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約のスポット便納品年月日の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>文字列に変換されたスポット便納品年月日</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewSpotYMD() As String
        Get
            ' There is no Nothing check, so a non-spot row with an unset spot date still gets
            ' formatted.
            Return Format(p_usrChild(p_intDataInx).dteSpotYMD, "yy/MM/dd")
        End Get
    End Property
    ''' <summary>
    ''' 契約の休止開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestStartYMD() As Date
        Get
            ' Start of a pause in delivery, saved as DeliveryStopStartYMD with the same
            ' GF_DateToInt conversion as the other dates.
            Return p_usrChild(p_intDataInx).dteRestStartYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).dteRestStartYMD Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).dteRestStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestStartYMD(ByVal strID As String) As Date
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).dteRestStartYMD
        End Get
        Set(ByVal Value As Date)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteRestStartYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteRestStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止開始年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestStartYMD(ByVal intInx As Integer) As Date
        Get
            Return p_usrChild(intInx).dteRestStartYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteRestStartYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteRestStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止開始年月日の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>文字列に変換された休止開始年月日</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewRestStartYMD() As String
        Get
            ' Blank when the date still holds the default Date value; otherwise formatted with a
            ' two-digit year.
            If p_usrChild(p_intDataInx).dteRestStartYMD = Nothing Then Return ""
            Return Format(p_usrChild(p_intDataInx).dteRestStartYMD, "yy/MM/dd")
        End Get
    End Property
    ''' <summary>
    ''' 契約の休止終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestEndYMD() As Date
        Get
            ' End of the pause, saved as DeliveryStopEndYMD, with the same comparing setters as
            ' the start date.
            Return p_usrChild(p_intDataInx).dteRestEndYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).dteRestEndYMD Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).dteRestEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestEndYMD(ByVal strID As String) As Date
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).dteRestEndYMD
        End Get
        Set(ByVal Value As Date)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteRestEndYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteRestEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止終了年月日の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RestEndYMD(ByVal intInx As Integer) As Date
        Get
            Return p_usrChild(intInx).dteRestEndYMD
        End Get
        Set(ByVal Value As Date)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).dteRestEndYMD Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).dteRestEndYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の休止終了年月日の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>文字列に変換された休止終了年月日</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewRestEndYMD() As String
        Get
            ' Blank for the default Date value; otherwise the same two-digit-year format as the
            ' other View date properties.
            If p_usrChild(p_intDataInx).dteRestEndYMD = Nothing Then Return ""
            Return Format(p_usrChild(p_intDataInx).dteRestEndYMD, "yy/MM/dd")
        End Get
    End Property
    ''' <summary>
    ''' スポット便の商品数の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ItemCnt() As Integer
        Get
            ' Item count of a spot contract, saved as SpotItemCnt. The cursor setter marks the row
            ' changed whatever the value and logs nothing. The position overload compares first,
            ' respects Add mode and writes a spot log entry.
            Return p_usrChild(p_intDataInx).intItemCnt
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intItemCnt = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' スポット便の商品数の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ItemCnt(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intItemCnt
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intItemCnt Then
                    ' The log call comes before the assignment below, so when p_clsRireki receives
                    ' Me and intInx the row still holds the old count.
                    p_clsRireki.GS_AddSpotLogData(Me, intInx)
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intItemCnt = Value
        End Set
    End Property
    ''' <summary>
    ''' 新しい契約の追加
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Add()
        ' Appends a blank row and moves the cursor to it: with 3 rows, the cursor becomes 3, the
        ' array grows to 4 elements and the count becomes 4. After a delete has left a spare slot,
        ' the ReDim keeps the same length and reuses that slot. Add mode stops the comparing
        ' setters from flagging, so a new row reaches Save only if an unconditional setter ran on
        ' it, such as SyohinID, EmployeeID, the cursor ItemCnt, the cursor PatternData or the
        ' cursor HolidayType.
        p_intDataInx = p_intDataCnt
        ReDim Preserve p_usrChild(p_intDataCnt)
        p_intDataCnt = p_usrChild.Length
        p_blnADDFlg = True
    End Sub
    ''' <summary>
    ''' 追加した契約のチェック項目をクリアーする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddEnd()
        ' Only leaves Add mode; it does not flag the new row. A caller that set only comparing
        ' properties still has an unflagged row, which Save skips.
        p_blnADDFlg = False
    End Sub
    ''' <summary>
    ''' 使用するデータを次へ移動する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub NextData()
        ' The guard lets the cursor reach p_intDataCnt: with 3 rows it moves from 0 to 1, 2 and
        ' then 3, and only the call after that throws. Staying within rows 0 to DataCount - 1 is
        ' left to the caller.
        If p_intDataInx >= p_intDataCnt Then Throw New ArgumentOutOfRangeException
        p_intDataInx = p_intDataInx + 1
    End Sub
    ''' <summary>
    ''' 使用するデータを最初に乗ずる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FirstData()
        ' Resets the cursor only; it does not check that any row is loaded.
        p_intDataInx = 0
    End Sub
    ''' <summary>
    ''' 契約のデータ数
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property DataCount() As Integer
        Get
            ' Number of live rows, which can be one less than the array length after a delete.
            Return p_intDataCnt
        End Get
    End Property
    ''' <summary>
    ''' スポットの契約数を取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SpotCount() As Integer
        Get
            Dim i As Integer
            Dim intCuont As Integer
            ' Counts rows whose flag is exactly "1". NotSpotCount counts all the others, so the
            ' two always add up to DataCount.
            For i = 0 To p_intDataCnt - 1
                If p_usrChild(i).strSpotFlg = TYPE_FLG_SPOT Then intCuont = intCuont + 1
            Next
            Return intCuont
        End Get
    End Property
    ''' <summary>
    ''' スポットでない契約数を取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NotSpotCount() As Integer
        Get
            Dim i As Integer
            Dim intCuont As Integer
            For i = 0 To p_intDataCnt - 1
                ' Any flag other than "1" counts here, including "0" and any unexpected text.
                If p_usrChild(i).strSpotFlg <> TYPE_FLG_SPOT Then intCuont = intCuont + 1
            Next
            Return intCuont
        End Get
    End Property
    ''' <summary>
    '''  契約IDより配列内のIndexを取得
    '''  </summary>
    '''  <param name="intID">契約ID</param>
    '''  <returns>契約の配列におけるIndex</returns>
    Private Function PF_IDSearch(ByVal intID As Integer) As Integer
        ' Scans the live rows in order and returns the first whose contract ID matches, or -1 when
        ' none matches or no rows are loaded. Unsaved rows all carry ID 0, so searching for 0
        ' finds the first of them.
        Dim i As Integer
        For i = 0 To p_intDataCnt - 1
            If p_usrChild(i).intContractID = intID Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' 保持しているオブジェクトの開放
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' Drops all rows, the delete list, the cursor and the client, and clears the history
        ' helper, returning the object to its state after New. Row properties throw until the next
        ' Add or a GetContract that returns rows.
        p_usrChild = Nothing
        p_intDataInx = 0
        p_intDataCnt = 0
        p_intClientID = 0
        p_usrDelContract = Nothing
        p_intDelDataCnt = 0
        p_clsRireki.Clear()
        p_strChangeTime = Nothing
        p_strItemName = Nothing
        p_strChangeInfo = Nothing
        p_decPrice = Nothing
        p_intItemCnt = Nothing
        p_intItemRecord = Nothing
        p_intItemCD = Nothing
        p_intItemSubCD = Nothing
        p_blnADDFlg = False
    End Sub
    ''' <summary>
    ''' 契約の削除
    ''' </summary>
    ''' <param name="intContractID">削除する契約の契約ID</param>
    ''' <remarks></remarks>
    Public Sub DeleteContract(ByVal intContractID As Integer)
        Dim intTargetIndex As Integer
        Dim i As Integer
        Try
            ' An ID that is not loaded gives -1. The first access to p_usrChild(-1) below then
            ' throws, the handler swallows the exception, and no row is removed or counted as
            ' deleted.
            intTargetIndex = PF_IDSearch(intContractID)
            ' Only contracts with a positive ID are queued for a DELETE; a row with ID 0 was never
            ' inserted, so it is only removed from memory.
            If intContractID > 0 Then
                ReDim Preserve p_usrDelContract(p_intDelDataCnt)
                p_usrDelContract(p_intDelDataCnt) = p_usrChild(intTargetIndex)
                p_intDelDataCnt = p_intDelDataCnt + 1
            End If

            ' The flag text, converted to a number, chooses the history call: "0" goes to
            ' DeleteContract on p_clsRireki, and any other numeric flag goes to
            ' GS_DelSpotContract.
            If CDbl(p_usrChild(intTargetIndex).strSpotFlg) = 0 Then
                p_clsRireki.DeleteContract(intContractID)
            Else
                p_clsRireki.GS_DelSpotContract(intContractID)
            End If
            p_usrChild(intTargetIndex) = Nothing

            '取り除かれたデータを削除するデータの位置に移動していく
            For i = intTargetIndex + 1 To p_intDataCnt - 1
                ' Shifts each later row down one place and blanks its old slot. Deleting position
                ' 1 of 4 rows moves rows 2 and 3 to positions 1 and 2 and leaves slot 3 empty.
                p_usrChild(i - 1) = p_usrChild(i)
                p_usrChild(i) = Nothing
            Next
            p_intDataCnt = p_intDataCnt - 1
            ' Positions have shifted, so the cursor goes back to the first row rather than staying
            ' on a position that now holds a different contract.
            p_intDataInx = 0
            ' With the count now 3, ReDim Preserve to upper bound 3 keeps four elements. The last
            ' one is the spare empty slot, which the other members skip because they loop on
            ' p_intDataCnt.
            ReDim Preserve p_usrChild(p_intDataCnt)

        Catch ex As Exception
            ' Any failure, including an unknown ID, is swallowed here, and the caller gets no
            ' signal.
            Err.Clear()

        End Try

    End Sub
    ''' <summary>
    ''' 契約のソート
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PS_SortContract()
        Dim i As Integer
        Dim ii As Integer
        Dim uWork As New usrContract
        Dim endIndex As Integer = 0

        ' The first pass groups rows by flag: for each position it swaps in the first later row
        ' that has a smaller numeric flag, then moves on. Flags 1,1,0,0 become 0,1,1,0 after
        ' position 0 and 0,0,1,1 after position 1, so normal rows come before spot rows. CInt on a
        ' non-numeric flag throws, and GetContract's handler swallows that exception.
        For i = 0 To p_intDataCnt - 1
            For ii = i To p_intDataCnt - 1
                If CInt(p_usrChild(i).strSpotFlg) > CInt(p_usrChild(ii).strSpotFlg) Then
                    uWork = p_usrChild(ii)
                    p_usrChild(ii) = p_usrChild(i)
                    p_usrChild(i) = uWork
                    Exit For
                End If
            Next
        Next

        ' The second pass orders spot rows by dteSpotYMD, newest first: each spot position swaps
        ' with every later row that holds a later date, so it ends up holding the latest one. Spot
        ' dates of day 1, day 3 and day 2 become day 3, day 2 and day 1. Non-spot rows are skipped
        ' as starting positions.
        For i = 0 To p_intDataCnt - 1
            If p_usrChild(i).strSpotFlg <> TYPE_FLG_SPOT Then Continue For
            For ii = i To p_intDataCnt - 1
                If p_usrChild(i).dteSpotYMD < p_usrChild(ii).dteSpotYMD Then
                    uWork = p_usrChild(ii)
                    p_usrChild(ii) = p_usrChild(i)
                    p_usrChild(i) = uWork
                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' 契約の課税区分の取得・設定
    ''' </summary>
    ''' <value>1:課税 2:非課税 0:不正</value>
    ''' <returns>1:課税 2:非課税 0:不正</returns>
    ''' <remarks></remarks>
    Public Property TaxKbn() As Integer
        Get
            ' Tax category of the product, loaded from Bra_TaxKubun. The setter neither flags the
            ' row nor feeds any SQL here.
            Return p_usrChild(p_intDataInx).intTaxKbn
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intTaxKbn = Value
        End Set
    End Property
    ''' <summary>
    ''' 全ての契約の変更時刻の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ChangeTime() As Date
        Get
            ' Acts on the cursor row only. GetContract does not load dteChangeTime and the SQL
            ' builders do not write it, so it holds whatever the caller last set.
            Return p_usrChild(p_intDataInx).dteChangeTime
        End Get
        Set(ByVal Value As Date)
            p_usrChild(p_intDataInx).dteChangeTime = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の単価の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Price() As Decimal
        Get
            ' Unit price, written unquoted as Price by both SQL builders, so a value of 120
            ' appears as "Price = 120," in the UPDATE text.
            Return p_usrChild(p_intDataInx).decPrice
        End Get
        Set(ByVal Value As Decimal)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).decPrice Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).decPrice = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の単価の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Price(ByVal strID As String) As Decimal
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).decPrice
        End Get
        Set(ByVal Value As Decimal)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).decPrice Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).decPrice = Value
        End Set
    End Property
    ''' <summary>
    ''' 契約の単価の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Price(ByVal intInx As Integer) As Decimal
        Get
            Return p_usrChild(intInx).decPrice
        End Get
        Set(ByVal Value As Decimal)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).decPrice Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).decPrice = Value
        End Set
    End Property
    ''' <summary>
    ''' スポット便の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotFlg() As enuSpot
        Get
            ' The stored text is converted to enuSpot on read, so "1" reads as Spot and "0" as
            ' Nomal. None of the SpotFlg setters flags the row, and only PF_Insert writes the
            ' flag.
            Return p_usrChild(p_intDataInx).strSpotFlg
        End Get
        Set(ByVal Value As enuSpot)
            p_usrChild(p_intDataInx).strSpotFlg = Value
        End Set
    End Property
    ''' <summary>
    ''' スポット便の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotFlg(ByVal intInx As Integer) As enuSpot
        Get
            ' Position-based form of SpotFlg, with the same conversion between text and enuSpot.
            Return p_usrChild(intInx).strSpotFlg
        End Get
        Set(ByVal Value As enuSpot)
            p_usrChild(intInx).strSpotFlg = Value
        End Set
    End Property
    ''' <summary>
    ''' スポット便の設定・取得
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SpotFlg(ByVal strID As String) As enuSpot
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strSpotFlg
        End Get
        Set(ByVal Value As enuSpot)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            p_usrChild(intInx).strSpotFlg = Value
        End Set
    End Property
    ''' <summary>
    ''' パターン区分の設定・取得
    ''' 毎週1
    ''' 隔週2
    ''' 週数10
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Pattern() As Integer
        Get
            ' Delivery pattern number, saved as DeliveryTypeID. ViewPattern turns the values 1 to
            ' 6 into labels; for 3 it combines the label with PatternData.
            Return p_usrChild(p_intDataInx).intPattern
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(p_intDataInx).intPattern Then
                    p_usrChild(p_intDataInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(p_intDataInx).intPattern = Value
        End Set
    End Property
    ''' <summary>
    ''' パターン区分の設定・取得
    ''' 毎週1
    ''' 隔週2
    ''' 週数10
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Pattern(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intPattern
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intPattern Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intPattern = Value
        End Set
    End Property
    ''' <summary>
    ''' パターン区分の設定・取得
    ''' 毎週1
    ''' 隔週2
    ''' 週数10
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Pattern(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intPattern
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intPattern Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intPattern = Value
        End Set
    End Property
    ''' <summary>
    ''' 配達パターンの取得
    ''' </summary>
    ''' <value>配達パターン</value>
    ''' <returns>配達パターン</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewPattern() As String
        Get
            ' Values 1, 2 and 4 to 6 map to fixed labels. Value 3 appends the week label to
            ' PatternData, so PatternData "2" yields "2週". Any other value, including 0, gives an
            ' empty string.
            Select Case p_usrChild(p_intDataInx).intPattern
                Case 1
                    Return "毎週"
                Case 2
                    Return "隔週"
                Case 3
                    Return p_usrChild(p_intDataInx).strPatternData & "週"
                Case 4
                    Return "2週飛び"
                Case 5
                    Return "3週飛び"
                Case 6
                    Return "4週飛び"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' パターン区分が隔週、週数の時の日付を保持
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PatternData() As String
        Get
            ' Text saved as DeliveryTypeData, quoted and passed through GF_SingleQuato by both SQL
            ' builders. ViewPattern and ViewPatternData show it only for pattern 3.
            Return p_usrChild(p_intDataInx).strPatternData
        End Get
        Set(ByVal Value As String)
            ' The cursor setter flags the row whatever the value, even in Add mode. The
            ' contract-ID and position overloads compare first and respect Add mode.
            p_usrChild(p_intDataInx).strPatternData = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' パターン区分が隔週、週数の時の日付を保持
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PatternData(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).strPatternData
        End Get
        Set(ByVal Value As String)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).strPatternData Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).strPatternData = Value
        End Set
    End Property
    ''' <summary>
    ''' パターン区分が隔週、週数の時の日付を保持
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PatternData(ByVal intInx As Integer) As String
        Get
            Return p_usrChild(intInx).strPatternData
        End Get
        Set(ByVal Value As String)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).strPatternData Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).strPatternData = Value
        End Set
    End Property
    ''' <summary>
    ''' パターン区分が隔週、週数の時の曜日を返す
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewPatternData() As String
        Get
            ' Shows the pattern data only when the pattern is 3; for any other pattern a stored
            ' value stays hidden.
            If p_usrChild(p_intDataInx).intPattern = 3 Then
                Return p_usrChild(p_intDataInx).strPatternData
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' 祭日休日区分の設定・取得
    ''' </summary>
    ''' <value>1：なし、2：前倍、3：後倍</value>
    ''' <remarks></remarks>
    Public Property HolidayType() As Integer
        Get
            ' Holiday handling number, saved as HolidayDeliveryTypeID. The cursor setter flags the
            ' row unconditionally, while the contract-ID and position setters compare first and
            ' respect Add mode.
            Return p_usrChild(p_intDataInx).intHolidayType
        End Get
        Set(ByVal Value As Integer)
            p_usrChild(p_intDataInx).intHolidayType = Value
            p_usrChild(p_intDataInx).blnChangeFlg = True
        End Set
    End Property
    ''' <summary>
    ''' 祭日休日区分の設定・取得
    ''' </summary>
    ''' <value>1：なし、2：前倍、3：後倍</value>
    ''' <remarks></remarks>
    Public Property HolidayType(ByVal strID As String) As Integer
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            Return p_usrChild(intInx).intHolidayType
        End Get
        Set(ByVal Value As Integer)
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intHolidayType Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intHolidayType = Value
        End Set
    End Property
    ''' <summary>
    ''' 祭日休日区分の設定・取得
    ''' </summary>
    ''' <value>1：なし、2：前倍、3：後倍</value>
    ''' <remarks></remarks>
    Public Property HolidayType(ByVal intInx As Integer) As Integer
        Get
            Return p_usrChild(intInx).intHolidayType
        End Get
        Set(ByVal Value As Integer)
            If p_blnADDFlg = False Then
                If Value <> p_usrChild(intInx).intHolidayType Then
                    p_usrChild(intInx).blnChangeFlg = True
                End If
            End If
            p_usrChild(intInx).intHolidayType = Value
        End Set
    End Property
    ''' <summary>
    ''' 祭日休日区分の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewHolidayType() As String
        Get
            ' 0, and any value outside 1 to 3, gives an empty string; 1, 2 and 3 each give a fixed
            ' two-character label.
            Select Case p_usrChild(p_intDataInx).intHolidayType
                Case 0
                    Return ""
                Case 1
                    Return "祭休"
                Case 2
                    Return "前倍"
                Case 3
                    Return "後倍"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' 祭日休日区分の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewHolidayType(ByVal strID As String) As String
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            ' Same mapping as the cursor version, applied to the row found by contract ID.
            Select Case p_usrChild(intInx).intHolidayType
                Case 0
                    Return ""
                Case 1
                    Return "祭休"
                Case 2
                    Return "前倍"
                Case 3
                    Return "後倍"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' スポット便のチェックを行う
    ''' </summary>
    ''' <value></value>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property CheckSpot() As Boolean
        Get
            ' True only for the exact text "1"; any other flag, including unexpected text, reads
            ' as not spot.
            If p_usrChild(p_intDataInx).strSpotFlg = TYPE_FLG_SPOT Then Return True
            Return False
        End Get
    End Property
    ''' <summary>
    ''' スポット便のチェックを行う
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property CheckSpot(ByVal strID As String) As Boolean
        Get
            Dim intInx As Integer
            intInx = PF_IDSearch(strID)
            ' Same exact-match test, applied to the row found by contract ID.
            If p_usrChild(intInx).strSpotFlg = TYPE_FLG_SPOT Then Return True
            Return False
        End Get
    End Property
    ''' <summary>
    ''' DB設定
    ''' </summary>
    ''' <param name="clsDBInfo">DB設定クラス</param>
    ''' <param name="intShopID"></param>
    ''' <remarks></remarks>
    Public Sub Save(ByVal clsDBInfo As clsDB, ByVal intShopID As Integer)
        Dim intInx As Integer
        Dim strSQL As String

        ' First pass: each flagged row becomes one INSERT or UPDATE, which is executed and then
        ' has its flag cleared; unflagged rows are skipped entirely. Every statement runs through
        ' the clsDBInfo that the caller passed in.
        For intInx = 0 To p_intDataCnt - 1
            If p_usrChild(intInx).blnChangeFlg = True Then
                ' A row with ID 0 or less goes through PF_Insert, which also writes the new
                ' contract ID into the row. Because the flag is cleared afterwards, a later edit
                ' and Save on the same row build an UPDATE for that ID.
                If p_usrChild(intInx).intContractID <= 0 Then
                    strSQL = PF_Insert(intInx, clsDBInfo, intShopID)
                Else
                    strSQL = PF_Update(clsDBInfo, intInx, intShopID)
                End If

                ' Rows whose flag is not exactly "0" are added to the spot log before their
                ' statement runs; normal rows add nothing here.
                If p_usrChild(intInx).strSpotFlg = TYPE_FLG_NOMAL Then
                Else
                    p_clsRireki.GS_AddSpotLogData(Me, intInx)
                End If

                'DB execute
                clsDBInfo.GF_TranDBExecute(strSQL, False)

                'Update状態をクリア
                p_usrChild(intInx).blnChangeFlg = False
            End If
        Next

        ' Deletes run after all inserts and updates, one statement per queued copy, and the delete
        ' list is left as it is.
        For intInx = 0 To p_intDelDataCnt - 1
            strSQL = PF_Delete(clsDBInfo, intInx, intShopID)
            'DB execute
            clsDBInfo.GF_TranDBExecute(strSQL, False)
        Next

        ' History is handed over only after the row loop, so new contracts already carry the IDs
        ' that PF_Insert assigned by the time Me is passed to GS_SetContractID.
        p_clsRireki.GS_SetClientID(p_intClientID)
        p_clsRireki.GS_SetContractID(Me)
        p_clsRireki.GS_ContractRirekiSave(clsDBInfo, intShopID)
        p_clsRireki.GS_ContractSpotSave(clsDBInfo, intShopID)

        'TblContractRireki用 Add by 2013/08/08
        For intInx = 0 To p_intDataCnt - 1
            ' Runs once for every loaded row, changed or not; p_clsRireki.Clear is called after
            ' this loop.
            p_clsRireki.GS_ContractRireki(clsDBInfo, p_usrChild(intInx).intContractID, intShopID)
        Next

        'TblContractRirekiテーブル更新用Objectクリア
        p_clsRireki.Clear()

    End Sub
    ''' <summary>
    ''' 契約の履歴を排他処理でDBに書き込む
    ''' </summary>
    ''' <param name="intShopID"></param>
    ''' <remarks></remarks>
    Public Sub GS_RirekiSave(ByVal intShopID As Integer)
        ' Writes the contract history for every loaded row on its own connection, between
        ' GS_SetTransaction and GS_TransactionCommit. It returns silently if the connection cannot
        ' open, rolls back and swallows any exception, and always closes the connection. Unlike
        ' Save, it does not clear p_clsRireki afterwards.
        Dim clsDB As New clsDB
        Dim intInx As Integer

        '排他処理

        If clsDB.GF_DBOpen = False Then Exit Sub '接続を開く
        Try
            '★★排他処理を開始
            clsDB.GS_SetTransaction()

            ' The loop covers every live row; a failure on any row sends control to the rollback
            ' for the whole call.
            For intInx = 0 To p_intDataCnt - 1

                '契約の履歴を書き込む
                p_clsRireki.GS_ContractRireki(clsDB, p_usrChild(intInx).intContractID, intShopID)
            Next

            '★★排他処理を終了 書き込む
            clsDB.GS_TransactionCommit()
        Catch ex As Exception
            ' The exception is dropped after Err.Clear, so the caller cannot tell a rolled-back
            ' write from a committed one.
            Err.Clear()
            '★★ロールバック
            clsDB.GS_TransactionRollback()
        Finally
            clsDB.GS_DBClose()  '接続を閉じる
        End Try
    End Sub
    ''' <summary>
    ''' 契約のInsert文を作成
    ''' </summary>
    ''' <param name="intContractInx"></param>
    ''' <param name="intShopID"></param>
    ''' <returns>InsertSQL文</returns>
    ''' <remarks></remarks>
    Private Function PF_Insert(ByVal intContractInx As Integer,
                               ByVal clsDBInfo As clsDB, ByVal intShopID As Integer) As String
        ' Builds the INSERT text for one row and, as a side effect, stores a newly issued contract
        ' ID in that row. The ID comes from the caller's object when the data source is "DMC For
        ' Access", and from a separate local clsDB otherwise. Because the ID is stored before the
        ' statement runs, the row keeps it even if the INSERT later fails.
        Dim clsDB As New clsDB
        Dim strFeldSet As String
        Dim strValueSet As String
        Dim strSQL As String
        Dim intInx As Integer

        intInx = intContractInx

        '連番採番(排他)

        If Mod_Value.g_strDataSource = "DMC For Access" Then
            p_usrChild(intInx).intContractID = clsDBInfo.GF_TranGetMstID("TblContract", clsDBInfo, intShopID)
        Else
            p_usrChild(intInx).intContractID = clsDB.GF_GetMstID("TblContract", intShopID)
        End If
        ' Column names and values are built side by side in two strings, one pair per field; a new
        ' column must be appended to both at the same point to keep them aligned.
        strFeldSet = "HanbaitenID,"
        strValueSet = gintHanbaitenId & ", "
        strFeldSet = strFeldSet & "ContractID,"
        strValueSet = strValueSet & p_usrChild(intInx).intContractID & ", "
        strFeldSet = strFeldSet & " ClientID,"
        strValueSet = strValueSet & p_intClientID & ", "
        strFeldSet = strFeldSet & " Syo_ID,"
        strValueSet = strValueSet & p_usrChild(intInx).intSyohinID & ", "
        strFeldSet = strFeldSet & " Price,"
        strValueSet = strValueSet & p_usrChild(intInx).decPrice & ", "
        strFeldSet = strFeldSet & " SpotFlg,"
        ' Text values pass through GF_SingleQuato and are wrapped in single quotes; numeric fields
        ' are appended bare through implicit conversion.
        strValueSet = strValueSet & "'" & GF_SingleQuato(p_usrChild(intInx).strSpotFlg) & "', "
        strFeldSet = strFeldSet & " DeliveryTypeID,"
        strValueSet = strValueSet & p_usrChild(intInx).intPattern & ", "
        strFeldSet = strFeldSet & " DeliveryTypeData,"
        strValueSet = strValueSet & "'" & GF_SingleQuato(p_usrChild(intInx).strPatternData) & "', "
        strFeldSet = strFeldSet & " HolidayDeliveryTypeID,"
        strValueSet = strValueSet & p_usrChild(intInx).intHolidayType & ", "
        strFeldSet = strFeldSet & " Mon,"
        strValueSet = strValueSet & p_usrChild(intInx).intMon & ", "
        strFeldSet = strFeldSet & " Tue,"
        strValueSet = strValueSet & p_usrChild(intInx).intTue & ", "
        strFeldSet = strFeldSet & " Wed,"
        strValueSet = strValueSet & p_usrChild(intInx).intWed & ", "
        strFeldSet = strFeldSet & " Thu,"
        strValueSet = strValueSet & p_usrChild(intInx).intThu & ", "
        strFeldSet = strFeldSet & " Fri,"
        strValueSet = strValueSet & p_usrChild(intInx).intFri & ", "
        strFeldSet = strFeldSet & " Sat,"
        strValueSet = strValueSet & p_usrChild(intInx).intSat & ", "
        strFeldSet = strFeldSet & " Sun,"
        strValueSet = strValueSet & p_usrChild(intInx).intSun & ", "
        strFeldSet = strFeldSet & " DeliveryStartYMD,"
        ' Dates go through GF_DateToInt in ChangeYYYYMMDD mode and are quoted here, while
        ' PF_Update places the same conversions in its SQL unquoted.
        strValueSet = strValueSet & "'" & GF_DateToInt(p_usrChild(intInx).dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "
        strFeldSet = strFeldSet & " DeliveryEndYMD,"
        strValueSet = strValueSet & "'" & GF_DateToInt(p_usrChild(intInx).dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "
        strFeldSet = strFeldSet & " DeliveryStopStartYMD,"
        strValueSet = strValueSet & "'" & GF_DateToInt(p_usrChild(intInx).dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "
        strFeldSet = strFeldSet & " DeliveryStopEndYMD,"
        strValueSet = strValueSet & "'" & GF_DateToInt(p_usrChild(intInx).dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "
        strFeldSet = strFeldSet & " SpotYMD,"
        strValueSet = strValueSet & "'" & GF_DateToInt(p_usrChild(intInx).dteSpotYMD, enuChangeYMD.ChangeYYYYMMDD) & "', "
        strFeldSet = strFeldSet & " SpotItemCnt,"
        strValueSet = strValueSet & p_usrChild(intInx).intItemCnt & ", "
        strFeldSet = strFeldSet & " EmployeeID,"
        strValueSet = strValueSet & p_usrChild(intInx).intEmployeeID & ","
        strFeldSet = strFeldSet & " PCNAME,"
        ' PCNAME gets the local computer name and USERNAME gets Mod_Value.gstrUserId for every
        ' inserted row.
        strValueSet = strValueSet & "'" & GF_SingleQuato(My.Computer.Name) & "', "
        strFeldSet = strFeldSet & " USERNAME,"
        strValueSet = strValueSet & "'" & GF_SingleQuato(Mod_Value.gstrUserId) & "', "
        strFeldSet = strFeldSet & " ADDDATE,"
        ' Now is turned into text by concatenation, so the ADDDATE text follows the current
        ' culture's date format.
        strValueSet = strValueSet & "'" & Now & "', "
        ' ShopID is the last column and appears only when gstrVersionSeries is "1.6". Its value is
        ' intShopID when g_MltiBasedFlg is set, and 1 otherwise.
        If gstrVersionSeries = "1.6" Then
            If Mod_Value.g_MltiBasedFlg Then
                strFeldSet = strFeldSet & " ShopID"
                strValueSet = strValueSet & intShopID
            Else
                strFeldSet = strFeldSet & " ShopID"
                strValueSet = strValueSet & "1"
            End If
        End If
        ' Wraps the two lists into the final statement. PF_Insert only returns the text; Save
        ' executes it.
        strSQL = "INSERT INTO TblContract (" _
                 & strFeldSet & ") " _
                 & "VALUES (" _
                 & strValueSet & ");"

        Return strSQL
    End Function
    ''' <summary>
    ''' 契約のUpdate文を作成
    ''' </summary>
    ''' <param name="clsDB">DB設定</param>
    ''' <param name="intContractInx">InsertUpdate文を作成する契約の配列Index</param>
    ''' <param name="intShopID"></param>
    ''' <returns>SQL文</returns>
    ''' <remarks></remarks>
    Private Function PF_Update(ByVal clsDB As clsDB,
                               ByVal intContractInx As Integer, ByVal intShopID As Integer) As String
        ' The SET list covers product, pattern, holiday type, weekday counts, price, dates,
        ' employee, spot date and spot item count. The spot flag is not in it, so changes to it on
        ' a saved contract are not written by this statement.
        Dim strSQL As String
        Dim intInx As Integer
        intInx = intContractInx
        ' The statement is built in SET-list order and then narrowed by ContractID, by ShopID in
        ' the "1.6" series, and by HanbaitenID. With contract 57, shop 3 and multi-shop mode on,
        ' it ends in "WHERE ContractID =57 AND ShopID =3 AND HanbaitenID =" followed by
        ' gintHanbaitenId and a semicolon.
        strSQL = "UPDATE TblContract SET"
        strSQL = strSQL _
                 & " Syo_ID = " & p_usrChild(intInx).intSyohinID & ", "
        strSQL = strSQL _
                 & " DeliveryTypeID = " & p_usrChild(intInx).intPattern & ", "
        strSQL = strSQL _
                 & " DeliveryTypeData = '" & GF_SingleQuato(p_usrChild(intInx).strPatternData) & "', "
        strSQL = strSQL _
                 & " HolidayDeliveryTypeID = " & p_usrChild(intInx).intHolidayType & ", "
        strSQL = strSQL _
                 & " Mon = " & p_usrChild(intInx).intMon & ","
        strSQL = strSQL _
                 & " Tue = " & p_usrChild(intInx).intTue & ","
        strSQL = strSQL _
                 & " Wed = " & p_usrChild(intInx).intWed & ","
        strSQL = strSQL _
                 & " Thu = " & p_usrChild(intInx).intThu & ","
        strSQL = strSQL _
                 & " Fri = " & p_usrChild(intInx).intFri & ","
        strSQL = strSQL _
                 & " Sat = " & p_usrChild(intInx).intSat & ","
        strSQL = strSQL _
                 & " Sun = " & p_usrChild(intInx).intSun & ","
        strSQL = strSQL _
                 & " Price = " & p_usrChild(intInx).decPrice & ","
        ' Dates are the integers returned by GF_DateToInt in ChangeYYYYMMDD mode, inserted without
        ' quotes.
        strSQL = strSQL _
                 & " DeliveryStartYMD = " & GF_DateToInt(p_usrChild(intInx).dteStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ","
        strSQL = strSQL _
                 & " DeliveryEndYMD = " & GF_DateToInt(p_usrChild(intInx).dteEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ","
        strSQL = strSQL _
                 & " DeliveryStopStartYMD = " & GF_DateToInt(p_usrChild(intInx).dteRestStartYMD, enuChangeYMD.ChangeYYYYMMDD) & ","
        strSQL = strSQL _
                 & " DeliveryStopEndYMD = " & GF_DateToInt(p_usrChild(intInx).dteRestEndYMD, enuChangeYMD.ChangeYYYYMMDD) & ","
        strSQL = strSQL _
                 & " EmployeeID = " & p_usrChild(intInx).intEmployeeID & ","
        strSQL = strSQL _
                 & " SpotYMD = " & GF_DateToInt(p_usrChild(intInx).dteSpotYMD, enuChangeYMD.ChangeYYYYMMDD) & ","
        strSQL = strSQL _
                 & " SpotItemCnt = " & p_usrChild(intInx).intItemCnt & ", "
        strSQL = strSQL _
                 & " PCNAME = '" & GF_SingleQuato(My.Computer.Name) & "', "
        strSQL = strSQL _
                 & " USERNAME = '" & GF_SingleQuato(Mod_Value.gstrUserId) & "', "
        ' MODDATE has no trailing comma because the WHERE clause follows; Now becomes text in the
        ' current culture's format.
        strSQL = strSQL _
                 & " MODDATE = '" & Now & "'"
        strSQL = strSQL _
                 & " WHERE ContractID =" & p_usrChild(intInx).intContractID
        ' Multi-shop mode limits the update to intShopID; otherwise shop 1 is used, matching the
        ' ShopID that PF_Insert writes.
        If gstrVersionSeries = "1.6" Then
            If Mod_Value.g_MltiBasedFlg Then
                strSQL = strSQL _
                         & " AND ShopID =" & intShopID
            Else
                strSQL = strSQL _
                         & " AND ShopID = 1"
            End If
        End If
        ' HanbaitenID always narrows the update, so a row with the same ContractID under another
        ' HanbaitenID value is never touched.
        strSQL = strSQL _
                 & " AND HanbaitenID =" & gintHanbaitenId & ";"

        Return strSQL
    End Function
    ''' <summary>
    ''' 契約のDelete文を作成
    ''' </summary>
    ''' <param name="clsDB">DB設定</param>
    ''' <param name="intContractInx">InsertUpdate文を作成する契約の配列Index</param>
    ''' <param name="intShopID"></param>
    ''' <returns>SQL文</returns>
    ''' <remarks></remarks>
    Private Function PF_Delete(ByVal clsDB As clsDB,
                               ByVal intContractInx As Integer, ByVal intShopID As Integer) As String
        Dim strSQL As String
        Dim intInx As Integer

        intInx = intContractInx

        ' Reads from p_usrDelContract, not p_usrChild, because the row is no longer in the live
        ' array; intInx is the position in the delete list.
        strSQL = "DELETE FROM TblContract "
        strSQL = strSQL _
                 & " WHERE ContractID =" & p_usrDelContract(intInx).intContractID
        ' Same ShopID and HanbaitenID narrowing as PF_Update, so the DELETE uses the same shop
        ' scope.
        If gstrVersionSeries = "1.6" Then
            If Mod_Value.g_MltiBasedFlg Then
                strSQL = strSQL _
                         & " AND ShopID =" & intShopID
            Else
                strSQL = strSQL _
                         & " AND ShopID = 1"
            End If
        End If
        strSQL = strSQL _
                 & " AND HanbaitenID =" & gintHanbaitenId

        Return strSQL
    End Function
    ''' <summary>
    ''' 特定の顧客の契約を取得
    ''' </summary>
    ''' <param name="intClientID">顧客ID</param>
    ''' <remarks></remarks>
    Public Sub GetContract(ByVal intClientID As Integer, ByVal intShopID As Integer)
        ' Appends the client's contracts to the rows already held and does not call Clear, so
        ' loading a second client without Clear mixes both sets. It opens and closes its own
        ' connection and builds one of two queries, depending on the data source.
        Const intTableCnt As Integer = 0
        Dim clsDB As New clsDB
        Dim drDBREAD As OdbcDataReader = Nothing
        Dim strSQL As String

        If Mod_Value.g_strDataSource = "DMC For Access" Then
            ' Access form: joins TblContract to MstSyohin, aliased as MstMaxSyohin, with an inner
            ' join, and to MstEmployee with a left join. Contracts whose product does not join are
            ' left out, while a contract without a matching employee still loads.
            strSQL = "SELECT TblContract.ContractID AS ContractID,"
            strSQL = strSQL & " TblContract.ClientID as ClientID,"
            strSQL = strSQL & " TblContract.DeliveryTypeID,"
            strSQL = strSQL & " TblContract.DeliveryTypeData,"
            strSQL = strSQL & " TblContract.HolidayDeliveryTypeID,"
            strSQL = strSQL & " TblContract.Sun, TblContract.Mon, TblContract.Tue, "
            strSQL = strSQL & " TblContract.Wed, TblContract.Thu, TblContract.Fri, TblContract.Sat,"
            strSQL = strSQL & " TblContract.Price, TblContract.DeliveryStartYMD, TblContract.DeliveryEndYMD,"
            strSQL = strSQL & " TblContract.SpotFlg, TblContract.SpotItemCnt, TblContract.SpotYMD,"
            strSQL = strSQL & " TblContract.DeliveryStopStartYMD, TblContract.DeliveryStopEndYMD,"
            strSQL = strSQL & " MstMaxSyohin.Syo_ID,"
            strSQL = strSQL & " MstMaxSyohin.Syo_Name, MstMaxSyohin.Syo_NickName, MstMaxSyohin.Syo_CD, MstMaxSyohin.Syo_EdaID,"
            strSQL = strSQL & " MstMaxSyohin.Syo_Record_ID, "
            strSQL = strSQL & " MstMaxSyohin.Branch_CD ,MstMaxSyohin.Bra_TaxKubun, "
            strSQL = strSQL & " MstEmployee.Emp_ID,MstEmployee.Emp_CD, MstEmployee.Emp_NickName"
            ' Access SQL requires a query with more than one join to nest the joins in
            ' parentheses, which is why the first join is wrapped.
            strSQL = strSQL & " FROM (TblContract INNER JOIN MstSyohin AS MstMaxSyohin"
            strSQL = strSQL & " ON TblContract.Syo_ID = MstMaxSyohin.Syo_ID"

            '店舗IDの結合
            If gstrVersionSeries = "1.6" Then
                strSQL = strSQL & " AND TblContract.ShopID = MstMaxSyohin.Syo_ShopID"
            End If

            strSQL = strSQL & " AND TblContract.HanbaitenID = MstMaxSyohin.HanbaitenID)"

            strSQL = strSQL & " LEFT JOIN MstEmployee ON MstEmployee.HanbaitenID = TblContract.HanbaitenID"

            '店舗IDの結合
            If gstrVersionSeries = "1.6" Then
                strSQL = strSQL & " AND MstEmployee.Emp_ShopID = TblContract.ShopID"
            End If

            strSQL = strSQL & " AND MstEmployee.Emp_ID = TblContract.EmployeeID"

            ' In the "1.6" series the Access form filters on a fixed ShopID of 1 whatever
            ' intShopID is, and it excludes products whose DEL_FLG is not 0.
            strSQL = strSQL & " WHERE ClientId = " & intClientID

            '店舗IDの抽出条件
            If gstrVersionSeries = "1.6" Then
                strSQL = strSQL & " AND TblContract.ShopID = 1"
            End If

            strSQL = strSQL & " AND TblContract.HanbaitenID = " & gintHanbaitenId

            'Access版
            strSQL = strSQL & " AND MstMaxSyohin.DEL_FLG = 0"

            ' The ORDER BY sets the load order, which PS_SortContract then changes: normal rows
            ' move ahead of spot rows, and spot rows are reordered by spot date.
            strSQL = strSQL & " ORDER BY TblContract.DeliveryEndYMD, TblContract.SpotFlg, MstMaxSyohin.Syo_SortNo, TblContract.DeliveryStartYMD DESC, TblContract.SpotYMD DESC"
        Else
            ' Other data sources read the V_GetContract view. The employee conditions accept a
            ' null Emp_ShopID, so contracts without a matched employee still load.
            strSQL = "SELECT * FROM V_GetContract"
            strSQL = strSQL & " WHERE ClientId = " & intClientID

            If gstrVersionSeries = "1.6" Then
                '商品マスタ用と全体設定
                If g_MltiBasedFlg Then
                    '店舗IDの抽出条件
                    strSQL = strSQL & " AND V_GetContract.ShopID = " & intShopID 'Ver_20.19.08 2020/05/04
                    '全体共通の場合
                    If g_MltiBasedMasterFlg Then
                        ' With g_MltiBasedMasterFlg set, product and employee rows must belong to
                        ' intShopID; otherwise they must belong to shop 1, while the contracts
                        ' still follow intShopID.
                        strSQL = strSQL & " AND Syo_ShopID = " & intShopID
                        strSQL = strSQL & " AND (Emp_ShopID = " & intShopID & " OR Emp_ShopID Is Null) "
                    Else
                        'Ver14.01.14 追加 社員マスタが店舗にて管理される場合の追加条件(20131105)
                        '全体管理の場合
                        strSQL = strSQL & " AND Syo_ShopID = 1"
                        strSQL = strSQL & " AND (Emp_ShopID = 1 OR Emp_ShopID Is Null) "
                    End If
                Else
                    '非表示の商品を表示する対応 Ver10

                    '店舗IDの抽出条件 Ver10
                    '全店舗売上集計オプション迄追加
                    strSQL = strSQL & " AND V_GetContract.ShopID = 1"
                    strSQL = strSQL & " AND Syo_ShopID = 1"
                    'Ver14.01.14 追加 社員マスタが店舗にて管理される場合の追加条件(20131105)
                    strSQL = strSQL & " AND (Emp_ShopID = 1 OR Emp_ShopID Is Null) "
                End If
            End If
            strSQL = strSQL & " AND V_GetContract.HanbaitenID = " & gintHanbaitenId

            strSQL = strSQL & " ORDER BY DeliveryEndYMD, SpotFlg, Syo_SortNo, DeliveryStartYMD DESC, SpotYMD DESC"
        End If

        ' If the connection or the reader fails, the method returns with nothing loaded; the
        ' Finally block still runs and closes both.
        Try
            '接続を開く
            If clsDB.GF_DBOpen = False Then Exit Sub

            If clsDB.GF_DBReader(strSQL, drDBREAD, CType(-1, CommandBehavior)) = False Then
                Exit Sub
            End If
            ' Set only once the reader has opened, so a failed query leaves the previous client ID
            ' in place.
            p_intClientID = intClientID
            Do While drDBREAD.Read
                ' Add moves the cursor to the new slot, and AddEnd leaves Add mode. The fields
                ' below are written straight into the array, so loaded rows keep blnChangeFlg
                ' False and Save ignores them until they are edited.
                Add()
                With Me
                    ' Each column goes through GS_NullToIIf with a second argument of the matching
                    ' type; date columns are read as integers and turned into Date values by
                    ' GF_IntToDate.
                    .p_usrChild(p_intDataInx).intContractID = GS_NullToIIf(drDBREAD("ContractID"), 0)
                    .p_usrChild(p_intDataInx).intSyohinID = GS_NullToIIf(drDBREAD("Syo_ID"), 0)
                    .p_usrChild(p_intDataInx).strSyohinCD = GS_NullToIIf(drDBREAD("Syo_CD"), 0)
                    .p_usrChild(p_intDataInx).intSyohinEdaID = GS_NullToIIf(drDBREAD("Syo_EdaID"), 0)
                    .p_usrChild(p_intDataInx).strSyohinEdaCD = GS_NullToIIf(drDBREAD("Branch_CD"), "")
                    .p_usrChild(p_intDataInx).intRecordID = GS_NullToIIf(drDBREAD("Syo_Record_ID"), 0)
                    '課税区分対応による追加 2016/06/02
                    .p_usrChild(p_intDataInx).intTaxKbn = GS_NullToIIf(drDBREAD("Bra_TaxKubun"), 0)
                    .p_usrChild(p_intDataInx).dteStartYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStartYMD"), 0))
                    .p_usrChild(p_intDataInx).dteEndYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryEndYMD"), 0))
                    .p_usrChild(p_intDataInx).intPattern = GS_NullToIIf(drDBREAD("DeliveryTypeID"), 0)
                    .p_usrChild(p_intDataInx).strPatternData = GS_NullToIIf(drDBREAD("DeliveryTypeData"), "0")
                    .p_usrChild(p_intDataInx).intHolidayType = GS_NullToIIf(drDBREAD("HolidayDeliveryTypeID"), 1)
                    .p_usrChild(p_intDataInx).strSpotFlg = GS_NullToIIf(drDBREAD("SpotFlg"), "0")
                    .p_usrChild(p_intDataInx).intSun = GS_NullToIIf(drDBREAD("Sun"), 0)
                    .p_usrChild(p_intDataInx).intMon = GS_NullToIIf(drDBREAD("Mon"), 0)
                    .p_usrChild(p_intDataInx).intTue = GS_NullToIIf(drDBREAD("Tue"), 0)
                    .p_usrChild(p_intDataInx).intWed = GS_NullToIIf(drDBREAD("Wed"), 0)
                    .p_usrChild(p_intDataInx).intThu = GS_NullToIIf(drDBREAD("Thu"), 0)
                    .p_usrChild(p_intDataInx).intFri = GS_NullToIIf(drDBREAD("Fri"), 0)
                    .p_usrChild(p_intDataInx).intSat = GS_NullToIIf(drDBREAD("Sat"), 0)
                    .p_usrChild(p_intDataInx).decPrice = GS_NullToIIf(drDBREAD("Price"), 0)
                    .p_usrChild(p_intDataInx).dteRestStartYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStopStartYMD"), 0))
                    .p_usrChild(p_intDataInx).dteRestEndYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStopEndYMD"), 0))
                    .p_usrChild(p_intDataInx).strSyohinName = GS_NullToIIf(drDBREAD("Syo_Name"), "")
                    .p_usrChild(p_intDataInx).strSyohinNameR = GS_NullToIIf(drDBREAD("Syo_NickName"), "")
                    .p_usrChild(p_intDataInx).intItemCnt = GS_NullToIIf(drDBREAD("SpotItemCnt"), 0)
                    .p_usrChild(p_intDataInx).dteSpotYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("SpotYMD"), 0))
                    .p_usrChild(p_intDataInx).intEmployeeID = GS_NullToIIf(drDBREAD("Emp_ID"), 0)
                    .p_usrChild(p_intDataInx).strEmployeeCD = GS_NullToIIf(drDBREAD("Emp_CD"), "")
                    .p_usrChild(p_intDataInx).strEmployeeName = GS_NullToIIf(drDBREAD("Emp_NickName"), "")
                End With
                AddEnd()
            Loop

            'ソート
            PS_SortContract()
        Catch ex As Exception
        Finally
            ' The empty Catch above swallows any error, such as a failed conversion in the loop,
            ' and leaves the rows read so far in place without the sort having completed. The
            ' reader and connection are closed either way.
            clsDB.GS_DRClose(drDBREAD)
            clsDB.GS_DBClose()
        End Try
    End Sub
    ''' <summary>
    ''' トランザクションで特定の顧客の契約を取得
    ''' </summary>
    ''' <param name="intClientID">顧客ID</param>
    Public Sub GetContract(ByVal intClientID As Integer, ByVal clsDBInfo As clsDB, ByVal intShopID As Integer)
        ' Same load as the other overload, but inside the caller's connection: it reads through
        ' GF_TranDBReader on clsDBInfo, closes only the reader and leaves the connection to the
        ' caller. Rows are appended, not replaced.
        Const intTableCnt As Integer = 0
        Dim drDBREAD As OdbcDataReader = Nothing
        Dim strSQL As String

        If Mod_Value.g_strDataSource = "DMC For Access" Then
            strSQL = "SELECT TblContract.ContractID AS ContractID,"
            strSQL = strSQL & " TblContract.ClientID as ClientID,"
            strSQL = strSQL & " TblContract.DeliveryTypeID,"
            strSQL = strSQL & " TblContract.DeliveryTypeData,"
            strSQL = strSQL & " TblContract.HolidayDeliveryTypeID,"
            strSQL = strSQL & " TblContract.Sun, TblContract.Mon, TblContract.Tue, "
            strSQL = strSQL & " TblContract.Wed, TblContract.Thu, TblContract.Fri, TblContract.Sat,"
            strSQL = strSQL & " TblContract.Price, TblContract.DeliveryStartYMD, TblContract.DeliveryEndYMD,"
            strSQL = strSQL & " TblContract.SpotFlg, TblContract.SpotItemCnt, TblContract.SpotYMD,"
            strSQL = strSQL & " TblContract.DeliveryStopStartYMD, TblContract.DeliveryStopEndYMD,"
            strSQL = strSQL & " MstMaxSyohin.Syo_ID,"
            strSQL = strSQL & " MstMaxSyohin.Syo_Name, MstMaxSyohin.Syo_NickName, MstMaxSyohin.Syo_CD, MstMaxSyohin.Syo_EdaID,"
            strSQL = strSQL & " MstMaxSyohin.Syo_Record_ID, "
            strSQL = strSQL & " MstMaxSyohin.Branch_CD ,MstMaxSyohin.Bra_TaxKubun, "
            strSQL = strSQL & " MstEmployee.Emp_ID,MstEmployee.Emp_CD, MstEmployee.Emp_NickName"
            strSQL = strSQL & " FROM (TblContract INNER JOIN MstSyohin AS MstMaxSyohin"
            strSQL = strSQL & " ON TblContract.Syo_ID = MstMaxSyohin.Syo_ID"
            ' In the Access form, this overload always joins and filters on ShopID, without the
            ' version-series check that the other overload applies.
            strSQL = strSQL & " AND TblContract.ShopID = MstMaxSyohin.Syo_ShopID"
            strSQL = strSQL & " AND TblContract.HanbaitenID = MstMaxSyohin.HanbaitenID)"
            strSQL = strSQL & " LEFT JOIN MstEmployee ON MstEmployee.HanbaitenID = TblContract.HanbaitenID"
            strSQL = strSQL & " AND MstEmployee.Emp_ShopID = TblContract.ShopID"
            strSQL = strSQL & " AND MstEmployee.Emp_ID = TblContract.EmployeeID"
            strSQL = strSQL & " WHERE ClientId = " & intClientID
            strSQL = strSQL & " AND TblContract.ShopID = 1"
            strSQL = strSQL & " AND TblContract.HanbaitenID = " & gintHanbaitenId

            'Access版
            strSQL = strSQL & " AND MstMaxSyohin.DEL_FLG = 0"

            strSQL = strSQL & " ORDER BY TblContract.DeliveryEndYMD, TblContract.SpotFlg, MstMaxSyohin.Syo_SortNo, TblContract.DeliveryStartYMD DESC, TblContract.SpotYMD DESC"
        Else
            strSQL = "SELECT * FROM V_GetContract"
            strSQL = strSQL & " WHERE ClientId = " & intClientID

            If gstrVersionSeries = "1.6" Then
                '商品マスタ用と全体設定
                If g_MltiBasedFlg Then
                    '店舗IDの抽出条件
                    strSQL = strSQL & " AND V_GetContract.ShopID = " & intShopID 'Ver_20.19.08 2020/05/04
                    '全体共通の場合
                    If g_MltiBasedMasterFlg Then
                        strSQL = strSQL & " AND Syo_ShopID = " & intShopID
                        strSQL = strSQL & " AND (Emp_ShopID = " & intShopID & " OR Emp_ShopID Is Null) "
                    Else
                        'Ver14.01.14 追加 社員マスタが店舗にて管理される場合の追加条件(20131105)
                        '全体管理の場合
                        strSQL = strSQL & " AND Syo_ShopID = 1"
                        strSQL = strSQL & " AND (Emp_ShopID = 1 OR Emp_ShopID Is Null) "
                    End If
                Else
                    '非表示の商品を表示する対応 Ver10

                    '店舗IDの抽出条件 Ver10
                    '全店舗売上集計オプション迄追加
                    strSQL = strSQL & " AND V_GetContract.ShopID = 1"
                    strSQL = strSQL & " AND Syo_ShopID = 1"
                    'Ver14.01.14 追加 社員マスタが店舗にて管理される場合の追加条件(20131105)
                    strSQL = strSQL & " AND (Emp_ShopID = 1 OR Emp_ShopID Is Null) "
                End If
            End If
            strSQL = strSQL & " AND V_GetContract.HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " ORDER BY DeliveryEndYMD, SpotFlg, Syo_SortNo, DeliveryStartYMD DESC, SpotYMD DESC"
        End If

        Try
            ' On a failed read the method exits with nothing added; the Finally block still closes
            ' the reader.
            If clsDBInfo.GF_TranDBReader(strSQL, drDBREAD, CType(-1, CommandBehavior), False) = False Then
                Exit Sub
            End If
            p_intClientID = intClientID
            Do While drDBREAD.Read
                Add()
                With Me
                    .p_usrChild(p_intDataInx).intContractID = GS_NullToIIf(drDBREAD("ContractID"), 0)
                    .p_usrChild(p_intDataInx).intSyohinID = GS_NullToIIf(drDBREAD("Syo_ID"), 0)
                    .p_usrChild(p_intDataInx).strSyohinCD = GS_NullToIIf(drDBREAD("Syo_CD"), 0)
                    .p_usrChild(p_intDataInx).intSyohinEdaID = GS_NullToIIf(drDBREAD("Syo_EdaID"), 0)
                    .p_usrChild(p_intDataInx).strSyohinEdaCD = GS_NullToIIf(drDBREAD("Branch_CD"), "")
                    .p_usrChild(p_intDataInx).intRecordID = GS_NullToIIf(drDBREAD("Syo_Record_ID"), 0)
                    '課税区分対応による追加 2016/06/02
                    .p_usrChild(p_intDataInx).intTaxKbn = GS_NullToIIf(drDBREAD("Bra_TaxKubun"), 0)
                    .p_usrChild(p_intDataInx).dteStartYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStartYMD"), 0))
                    .p_usrChild(p_intDataInx).dteEndYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryEndYMD"), 0))
                    .p_usrChild(p_intDataInx).intPattern = GS_NullToIIf(drDBREAD("DeliveryTypeID"), 0)
                    .p_usrChild(p_intDataInx).strPatternData = GS_NullToIIf(drDBREAD("DeliveryTypeData"), "0")
                    .p_usrChild(p_intDataInx).intHolidayType = GS_NullToIIf(drDBREAD("HolidayDeliveryTypeID"), 1)
                    .p_usrChild(p_intDataInx).strSpotFlg = GS_NullToIIf(drDBREAD("SpotFlg"), "0")
                    .p_usrChild(p_intDataInx).intSun = GS_NullToIIf(drDBREAD("Sun"), 0)
                    .p_usrChild(p_intDataInx).intMon = GS_NullToIIf(drDBREAD("Mon"), 0)
                    .p_usrChild(p_intDataInx).intTue = GS_NullToIIf(drDBREAD("Tue"), 0)
                    .p_usrChild(p_intDataInx).intWed = GS_NullToIIf(drDBREAD("Wed"), 0)
                    .p_usrChild(p_intDataInx).intThu = GS_NullToIIf(drDBREAD("Thu"), 0)
                    .p_usrChild(p_intDataInx).intFri = GS_NullToIIf(drDBREAD("Fri"), 0)
                    .p_usrChild(p_intDataInx).intSat = GS_NullToIIf(drDBREAD("Sat"), 0)
                    .p_usrChild(p_intDataInx).decPrice = GS_NullToIIf(drDBREAD("Price"), 0)
                    .p_usrChild(p_intDataInx).dteRestStartYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStopStartYMD"), 0))
                    .p_usrChild(p_intDataInx).dteRestEndYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("DeliveryStopEndYMD"), 0))
                    .p_usrChild(p_intDataInx).strSyohinName = GS_NullToIIf(drDBREAD("Syo_Name"), "")
                    .p_usrChild(p_intDataInx).strSyohinNameR = GS_NullToIIf(drDBREAD("Syo_NickName"), "")
                    .p_usrChild(p_intDataInx).intItemCnt = GS_NullToIIf(drDBREAD("SpotItemCnt"), 0)
                    .p_usrChild(p_intDataInx).dteSpotYMD = GF_IntToDate(GS_NullToIIf(drDBREAD("SpotYMD"), 0))
                    .p_usrChild(p_intDataInx).intEmployeeID = GS_NullToIIf(drDBREAD("Emp_ID"), 0)
                    .p_usrChild(p_intDataInx).strEmployeeCD = GS_NullToIIf(drDBREAD("Emp_CD"), "")
                    .p_usrChild(p_intDataInx).strEmployeeName = GS_NullToIIf(drDBREAD("Emp_NickName"), "")
                End With
                AddEnd()
            Loop

            'ソート
            PS_SortContract()
        Catch ex As Exception
        Finally
            clsDBInfo.GS_DRClose(drDBREAD)
        End Try
    End Sub

    '契約を商品削除できるかのチェック
    ''' <summary>
    ''' 契約を削除出来るかどうかをチェック
    ''' </summary>
    ''' <param name="intContractID">削除対象契約ID</param>
    ''' <param name="intYMD">操作日</param>
    ''' <param name="intShopID">店舗ID</param>
    ''' <returns>削除可否</returns>
    ''' <remarks></remarks>
    Public Function GF_GetDelCheckContract(ByVal intContractID As Integer,
                                           ByVal intYMD As Integer,
                                           ByVal intShopID As Integer) As Boolean
        ' Returns True only when TblNohin holds no row for this contract with a Ymd earlier than
        ' intYMD; a single earlier row is enough to return False. A connection or reader failure,
        ' or any exception, also gives False, because blnReturnValue starts False and only the
        ' empty-result path sets it.
        Const intTableCnt As Integer = 0
        Dim intRowCnt As Integer = 0
        Dim clsDB As New clsDB
        Dim blnReturnValue As Boolean = False
        Dim drDBREAD As OdbcDataReader = Nothing
        Dim strSQL As String

        strSQL = "SELECT NohinID"
        strSQL = strSQL & " FROM TblNohin"
        strSQL = strSQL & " WHERE ContractID = " & intContractID
        strSQL = strSQL & " AND  Ymd < " & intYMD

        'アクセスか、単独SQLServerの時
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                '店舗IDの抽出条件
                strSQL = strSQL & " AND ShopID = " & intShopID
            Else
                strSQL = strSQL & " AND ShopID = 1"
            End If
        End If

        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

        Try
            '接続を開く
            If clsDB.GF_DBOpen = False Then
                clsDB.GS_DBClose()
                Return False
            End If

            If clsDB.GF_DBReader(strSQL, drDBREAD, CType(-1, CommandBehavior)) = False Then
                clsDB.GS_DRClose(drDBREAD)
                clsDB.GS_DBClose()
                Return False
            End If
            ' Only whether a first row exists matters; NohinID itself is never read.
            If drDBREAD.Read = False Then
                blnReturnValue = True
            End If

        Catch ex As Exception

        Finally
            clsDB.GS_DRClose(drDBREAD)
            clsDB.GS_DBClose()
        End Try
        Return blnReturnValue
    End Function
    ''' <summary>
    ''' 契約の履歴の表示
    ''' </summary>
    ''' <param name="intShopID">店舗ID</param>
    ''' <remarks></remarks>
    Public Sub GS_ViewRireki(ByVal intShopID As Integer)
        ' Clears the view buffer and reloads history for p_intClientID, so GetContract or ClientID
        ' must have set the client first. The Rireki read properties and RirekiMoveNext then walk
        ' the result, with RirekiCount as the bound.
        p_clsRireki.LogViewClear()
        p_clsRireki.GS_ContractRirekiView(p_intClientID, intShopID)
    End Sub
    ''' <summary>
    ''' スポット便の履歴表示
    ''' </summary>
    ''' <param name="intShopID"></param>
    ''' <remarks></remarks>
    Public Sub GS_ViewSpotLog(ByVal intShopID As Integer)
        ' Spot counterpart: clears the spot buffer and reloads it for p_intClientID. The Spot read
        ' properties and SpotMoveNext walk the result, bounded by SpotLogCount.
        p_clsRireki.LogSpotClear()
        p_clsRireki.GS_ContractSpotLogView(p_intClientID, intShopID)
    End Sub

    '一時テーブルに履歴用データセット 管理番号、処理内容 add by 2013/05/08
    ''' <summary>
    ''' 移送前履歴ログデータの設定
    ''' </summary>
    ''' <param name="intActionInx">文字指示名を取得するための列挙体値</param>
    ''' <param name="intRirekiID">挿入した履歴のID</param>
    ''' <param name="blnChk"></param>
    ''' <remarks></remarks>
    Public Sub GS_SettingBeforeLog(ByVal intActionInx As Integer, ByRef intRirekiID As Integer, Optional ByVal blnChk As Boolean = False)
        ' Both log setters pass Me with the cursor position, so the cursor must be on the intended
        ' contract, for example through SetKeyID, before either is called. intRirekiID is passed
        ' ByRef, so GS_BeforeContractLog can hand a value back.
        p_clsRireki.GS_BeforeContractLog(Me, p_intDataInx, intActionInx, intRirekiID, blnChk)
    End Sub
    ''' <summary>
    ''' 移送後履歴ログデータの設定
    ''' </summary>
    ''' <param name="intActionInx">文字指示名を取得するための列挙体値</param>
    ''' <param name="intRirekiID">挿入した履歴の履歴ID</param>
    ''' <param name="blnChk"></param>
    ''' <remarks></remarks>
    Public Sub GS_SettingAfterLog(ByVal intActionInx As Integer, ByRef intRirekiID As Integer, Optional ByVal blnChk As Boolean = False)
        ' Same cursor rule as GS_SettingBeforeLog, forwarding to GS_AfterContractLog with
        ' intRirekiID passed ByRef.
        p_clsRireki.GS_AfterContractLog(Me, p_intDataInx, intActionInx, intRirekiID, blnChk)
    End Sub

    '商品変更した商品のアイテムID名を解除する
    'Add 2013/06/04
    ''' <summary>
    ''' 商品事項目の変更の履歴をクリアする
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public Property ChangeItemFLG() As Boolean
        Get
            ' Forwards to the history helper and is unrelated to ItemChangeFlg, which is stored on
            ' each row.
            Return p_clsRireki.ChangeItemFLG
        End Get
        Set(value As Boolean)
            p_clsRireki.ChangeItemFLG = value
        End Set
    End Property

    '履歴Xsの時刻・名前・履歴を取得するTypeアプリケーションをコールする為に使用してる
    ''' <summary>
    ''' 全ての契約の履歴を変更日時を取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>変更日時</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RirekiChangeTime() As String
        Get
            ' Returns the current entry of the history loaded by GS_ViewRireki. RirekiItemName and
            ' RirekiChangeInfo read alongside it, and RirekiMoveNext forwards to
            ' p_clsRireki.NextData to move on.
            Return p_clsRireki.LogDateTime
        End Get
    End Property
    ''' <summary>
    ''' 全ての契約の履歴を商品名を取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>商品名</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RirekiItemName() As String
        Get
            Return p_clsRireki.LogSyohinName
        End Get
    End Property
    ''' <summary>
    ''' 全ての契約の履歴を変更内容を取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>変更内容</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RirekiChangeInfo() As String
        Get
            Return p_clsRireki.LogDetail
        End Get
    End Property
    ''' <summary>
    ''' 全ての契約の履歴数を取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RirekiCount() As Integer
        Get
            ' Count of the entries loaded by GS_ViewRireki; it is the bound for loops that use
            ' RirekiMoveNext.
            Return p_clsRireki.DataCount
        End Get
    End Property
    ''' <summary>
    ''' 全スポット便の履歴数を取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SpotLogCount() As Integer
        Get
            ' Count for the spot log loaded by GS_ViewSpotLog, used as the bound when walking it
            ' with SpotMoveNext.
            Return p_clsRireki.DataSCount
        End Get
    End Property
    ''' <summary>
    ''' スポット便の契約IDを取得
    ''' </summary>
    ''' <value>契約ID</value>
    ''' <returns>契約ID</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotContractID() As Integer
        Get
            ' This and the other Spot read properties forward to the spot log that GS_ViewSpotLog
            ' loaded into p_clsRireki.
            Return p_clsRireki.SpotContractID
        End Get
    End Property
    ''' <summary>
    ''' スポット便の追加時間を取得
    ''' </summary>
    ''' <value>追加時間</value>
    ''' <returns>追加時間</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotAddTime() As String
        Get
            Return p_clsRireki.LogAddTime
        End Get
    End Property
    ''' <summary>
    ''' スポット便の商品名の取得
    ''' </summary>
    ''' <value>商品名</value>
    ''' <returns>商品名</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotSyohinName() As String
        Get
            Return p_clsRireki.LogSyohinSName
        End Get
    End Property
    ''' <summary>
    ''' スポット便の商品コードの取得
    ''' </summary>
    ''' <value>商品コード</value>
    ''' <returns>商品コード</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotSyohinCode() As String
        Get
            Return p_clsRireki.LogSyohinCode
        End Get
    End Property
    ''' <summary>
    ''' スポット便の商品枝コードの取得
    ''' </summary>
    ''' <value>商品枝コード</value>
    ''' <returns>商品枝コード</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotSyohinBranch() As String
        Get
            Return p_clsRireki.LogSyohinBranch
        End Get
    End Property
    ''' <summary>
    ''' スポット便の単価の取得
    ''' </summary>
    ''' <value>単価</value>
    ''' <returns>単価</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotPrice() As String
        Get
            Return p_clsRireki.LogPrice
        End Get
    End Property
    ''' <summary>
    ''' スポット便の納品年月日の取得
    ''' </summary>
    ''' <value>納品年月日</value>
    ''' <returns>納品年月日</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotSpotYMD() As String
        Get
            Return p_clsRireki.LogSpotYMD
        End Get
    End Property
    ''' <summary>
    ''' スポット便の商品数の取得
    ''' </summary>
    ''' <value></value>
    ''' <returns>商品数</returns>
    ''' <remarks>また、引数としてIndex値をとる事は出来ない</remarks>
    Public ReadOnly Property SpotItemCnt() As String
        Get
            Return p_clsRireki.LogItemCnt
        End Get
    End Property
    ''' <summary>
    ''' 履歴データを次に移す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RirekiMoveNext()
        ' Forwards to p_clsRireki.NextData; the contract row cursor p_intDataInx is not affected.
        p_clsRireki.NextData()
    End Sub
    ''' <summary>
    ''' スポット便の履歴データを次に移す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SpotMoveNext()
        ' Forwards to NextSpotData and likewise leaves the contract row cursor alone.
        p_clsRireki.NextSpotData()
    End Sub

    ' 配達開始日の取得
    ' 20030515
    ''' <summary>
    ''' 配達開始日の取得
    ''' </summary>
    ''' <param name="intContractID">配達開始日</param>
    ''' <param name="intShopID"></param>
    ''' <returns>配達開始日</returns>
    ''' <remarks></remarks>
    Public Function GF_GetMainDeliStartYMD(ByVal intContractID As Integer, ByVal intShopID As Integer) As Integer
        ' Returns DeliveryStartYMD from the last matching TblContractRireki row in RirekiID,
        ' ADDDATE order. It returns 0 when no row matches or when the connection or reader fails.
        Dim clsDB As New clsDB
        Dim drDBREAD As OdbcDataReader = Nothing
        Dim strSQL As String
        Dim intReturnYMD As Integer = 0

        strSQL = " SELECT "
        strSQL = strSQL & " TblContractRireki.DeliveryStartYMD "
        strSQL = strSQL & " FROM TblContractRireki "
        strSQL = strSQL & " WHERE TblContractRireki.ContractID = " & intContractID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSQL = strSQL & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSQL = strSQL & " AND TblContractRireki.ShopID = 1"
            End If
        End If
        strSQL = strSQL & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        ' A row matches when AddNewFlg is 0 or 2 and ActionID equals CON_MNU_ADD_ITEM, or when
        ' AddNewFlg is 1 or 2 and ActionID equals CON_MNU_CHANGE_ITEM.
        strSQL = strSQL & " AND (((TblContractRireki.AddNewFlg = 0 OR TblContractRireki.AddNewFlg = 2) "
        strSQL = strSQL & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ") "
        strSQL = strSQL & " OR ((TblContractRireki.AddNewFlg = 1 OR TblContractRireki.AddNewFlg = 2) "
        strSQL = strSQL & " AND TblContractRireki.ActionID = " & CON_MNU_CHANGE_ITEM & ")) "
        strSQL = strSQL & " ORDER BY TblContractRireki.RirekiID, TblContractRireki.ADDDATE "

        '接続を開く
        If clsDB.GF_DBOpen = False Then
            clsDB.GS_DBClose()
            Return 0
        End If

        If clsDB.GF_DBReader(strSQL, drDBREAD, CType(-1, CommandBehavior)) = False Then
            clsDB.GS_DRClose(drDBREAD)
            clsDB.GS_DBClose()
            Return 0
        End If
        Try
            Do While drDBREAD.Read
                ' Each row overwrites the previous value, so with matching RirekiIDs 4, 9 and 11
                ' the value from row 11 is returned. The field is converted implicitly to Integer,
                ' so a null DeliveryStartYMD throws InvalidCastException, which leaves the
                ' function after Finally closes the reader and connection.
                intReturnYMD = drDBREAD("DeliveryStartYMD")
            Loop
        Finally
            clsDB.GS_DRClose(drDBREAD)
            clsDB.GS_DBClose()
        End Try

        Return intReturnYMD
    End Function
End Class
