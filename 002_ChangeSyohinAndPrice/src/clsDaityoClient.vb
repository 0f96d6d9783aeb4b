' Holds one customer record read from the client, delivery, billing-info and agreement data, and
' exposes it as properties along with display-formatted dates and trading-period figures.
' GetClient builds a query from the data-source and version globals, runs it through clsDB and
' passes the reader to PS_SetClientData, which copies the columns into the private fields. The
' delivery and collect ID and Jun setters keep the value they replace. NextClient and PrevClient
' first step through DeliveryJun inside the current course, then fall back to the neighbouring
' course found by PF_GetClientNextCourse. Clear returns the fields to their defaults so one
' instance can be reused.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc

Public Class clsDaityoClient
    ''' <summary>
    ''' The two Jun constants are added to a course's index in PF_GetClientNextCourse, and they
    ''' choose ascending or descending order in PF_GetNextCourseDeliveryJun.
    ''' </summary>
    Private Const JUN_NEXT As Integer = 1
    Private Const JUN_PREV As Integer = -1

    '↓（各クラスで使用するﾒﾝﾊﾞ、プロパティ、メソッド以外）
    Private p_strName As String
    Private p_strKanaName As String
    Private p_strClientCD As String
    Private p_intClientID As Integer
    Private p_intShopID As Integer
    Private p_strAddress1 As String
    Private p_strAddress2 As String
    Private p_strYubin As String
    Private p_strTel1 As String
    Private p_strTel2 As String
    Private p_intHoliDayDeliveryTypeID As Integer
    Private p_strCollectComment As String
    Private p_intDeliveryId As Integer
    ''' <summary>
    ''' Filled only by the DeliveryId setter, which stores the old ID here before overwriting it.
    ''' PS_SetClientData writes p_intDeliveryId directly, so a database load does not change this
    ''' value.
    ''' </summary>
    Private p_intDeliveryPrevId As Integer
    Private p_intDeliveryJun As Integer
    Private p_intDeliveryPrevJun As Integer
    Private p_strDeliveryTekiyou1 As String
    Private p_dteDeliveryStartYMD As Date
    Private p_strBoxPosition As String
    Private p_strMapNo As String

    Private p_int2ndDeliveryId As Integer
    Private p_int2ndDeliveryJun As Integer
    Private p_dte2ndDeliveryStartYMD As Date
    Private p_int2ndDeliveryStaffID As Integer
    Private p_dte2ndDeliveryStaffYMD As Date
    Private p_dteBoxSettingYMD As Date
    Private p_intBoxSettingEmp_ID As Integer
    Private p_dteBoxRecoveryYMD As Date
    Private p_intBoxRecovery_Emp_ID As Integer
    Private p_intBoxTypeID As Integer
    Private p_strBoxPositionDetail As String

    Private p_intSeikyuGroupID As Integer
    Private p_strSeikyuAtena As String
    Private p_strSeikyuAddress As String
    Private p_strSeikyuTel As String
    Private p_strSeikyuTekiyou As String
    Private p_intSeikyuGassanID As Integer
    ''' <summary>
    ''' Starts at 0 here and is reset to 0 by PS_InitMember. It is loaded from the ParClientID
    ''' column, so 0 also covers a null column.
    ''' </summary>
    Private p_intGassanParentClientID As Integer = 0
    Private p_strGassanName As String
    Private p_strGassanClientCD As String
    Private p_intSeikyuCommentID As Integer
    Private p_dteSeikyuCommentYM As Date

    Private p_intParClientKBN As Integer
    Private p_intPrevParClientKBN As Integer
    Private p_intPrevParentClientID As Integer
    Private p_intMeijiSeikyuKbn As Integer

    ''' <summary>
    ''' Each Date field initialised to Nothing holds the default Date value, and the View properties
    ''' test for that value to mean "not set".
    ''' </summary>
    Private p_dteDealStartYMD As Date = Nothing
    Private p_dteContractYMD As Date = Nothing
    Private p_dteMainDeliStartYMD As Date = Nothing
    Private p_dteCancelYMD As Date = Nothing
    Private p_intContractEmp_ID As Integer
    Private p_intCancelRiyuuID As Integer
    Private p_intContractRiyuuID As Integer
    Private p_dteRecontractYMD As Date = Nothing
    Private p_ContractNotes As String

    Private p_intSeiyakuKBN As Integer
    Private p_intIntroductionKbn As Integer
    Private p_intIntroductionID As Integer
    Private p_strIntroductionName As String

    Private p_intBankID As Integer
    Private p_intSitenID As Integer
    Private p_intYokinType As Integer
    Private p_strKouzaNo As String
    Private p_strYokinClientName As String

    ''' <summary>
    ''' The initial value 1 is restored by PS_InitMember, so a cleared object reports the same
    ''' SinkiKbn as a new one.
    ''' </summary>
    Private p_intSinkiKbn As Integer = 1 '1:新規、0:解約、2:休止	

    Private p_strTutyoMark As String

    Private p_intCollectId As Integer
    Private p_intCollectPrevId As Integer
    Private p_intCollectJun As Integer
    Private p_intCollectPrevJun As Integer
    Private p_dteCollectStartYMD As Date

    Private p_intTaxKBN As Integer
    Private p_intZenKuriKBN As Integer

    ''' <summary>
    ''' SINKI, KAIYAKU and SAIKEIYAKU take the values 0, 1 and 2. p_intSeiyakuKBN holds the raw
    ''' integer loaded from the SeiyakuKBN column, and other integers may arrive there as well.
    ''' </summary>
    Enum enmSeiyakuKBN
        KBN_SINKI = 0
        KBN_KAIYAKU
        KBN_SAIKEIYAKU
    End Enum

    Public Property ClientName() As String
        Get
            ClientName = p_strName
        End Get
        Set(ByVal Value As String)
            p_strName = Value
        End Set
    End Property
    Public Property ClientKanaName() As String
        Get
            ClientKanaName = p_strKanaName
        End Get
        Set(ByVal Value As String)
            p_strKanaName = Value
        End Set
    End Property

    Public Property ClientCD() As String
        Get
            ClientCD = p_strClientCD
        End Get
        Set(ByVal Value As String)
            p_strClientCD = Value
        End Set
    End Property
    Public Property ClientId() As Integer
        Get
            ClientId = p_intClientID
        End Get
        Set(ByVal Value As Integer)
            p_intClientID = Value
        End Set
    End Property

    Public Property ShopID() As Integer
        Get
            ShopID = p_intShopID
        End Get
        Set(ByVal Value As Integer)
            p_intShopID = Value
        End Set
    End Property

    Public Property Tel1() As String
        Get
            Tel1 = p_strTel1
        End Get
        Set(ByVal Value As String)
            p_strTel1 = Value
        End Set
    End Property
    Public Property Tel2() As String
        Get
            Tel2 = p_strTel2
        End Get
        Set(ByVal Value As String)
            p_strTel2 = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = p_strAddress1
        End Get
        Set(ByVal Value As String)
            p_strAddress1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Address2 = p_strAddress2
        End Get
        Set(ByVal Value As String)
            p_strAddress2 = Value
        End Set
    End Property

    Public Property Yubin() As String
        Get
            Yubin = p_strYubin
        End Get
        Set(ByVal Value As String)
            p_strYubin = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter copies the current ID into p_intDeliveryPrevId before storing the new one.
    ''' Setting 5 and then 8 leaves DeliveryId = 8 and DeliveryPrevId = 5. Setting the same value
    ''' twice makes both equal.
    ''' </summary>
    Public Property DeliveryId() As Integer
        Get
            DeliveryId = p_intDeliveryId
        End Get
        Set(ByVal Value As Integer)
            p_intDeliveryPrevId = p_intDeliveryId
            p_intDeliveryId = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, because it changes only as a side effect of the DeliveryId setter.
    ''' </summary>
    Public ReadOnly Property DeliveryPrevId() As Integer
        Get
            DeliveryPrevId = p_intDeliveryPrevId
        End Get
    End Property

    ''' <summary>
    ''' Works like DeliveryId: the old order number moves into p_intDeliveryPrevJun on every
    ''' assignment, including one that leaves the value unchanged.
    ''' </summary>
    Public Property DeliveryJun() As Integer
        Get
            DeliveryJun = p_intDeliveryJun
        End Get
        Set(ByVal Value As Integer)
            p_intDeliveryPrevJun = p_intDeliveryJun
            p_intDeliveryJun = Value
        End Set
    End Property

    Public ReadOnly Property DeliveryPrevJun() As Integer
        Get
            DeliveryPrevJun = p_intDeliveryPrevJun
        End Get
    End Property

    Public Property DeliveryTekiyou1() As String
        Get
            DeliveryTekiyou1 = p_strDeliveryTekiyou1
        End Get
        Set(ByVal Value As String)
            p_strDeliveryTekiyou1 = Value
        End Set
    End Property

    Public Property DeliveryStartYMD() As Date
        Get
            DeliveryStartYMD = p_dteDeliveryStartYMD
        End Get
        Set(ByVal Value As Date)
            p_dteDeliveryStartYMD = Value
        End Set
    End Property

    Public Property BoxPosition() As String
        Get
            BoxPosition = p_strBoxPosition
        End Get
        Set(ByVal Value As String)
            p_strBoxPosition = Value
        End Set
    End Property
    Public Property MapNo() As String
        Get
            MapNo = p_strMapNo
        End Get
        Set(ByVal Value As String)
            p_strMapNo = Value
        End Set
    End Property

    Public Property DeliveryId2nd() As Integer
        Get
            DeliveryId2nd = p_int2ndDeliveryId
        End Get
        Set(ByVal Value As Integer)
            p_int2ndDeliveryId = Value
        End Set
    End Property
    Public Property DeliveryJun2nd() As Integer
        Get
            DeliveryJun2nd = p_int2ndDeliveryJun
        End Get
        Set(ByVal Value As Integer)
            p_int2ndDeliveryJun = Value
        End Set
    End Property

    Public Property DeliveryStartYMD2nd() As Date
        Get
            DeliveryStartYMD2nd = p_dte2ndDeliveryStartYMD
        End Get
        Set(ByVal Value As Date)
            p_dte2ndDeliveryStartYMD = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns "" for an unset date instead of formatting the default Date value. Otherwise it
    ''' returns six digits: the year's last two digits, then the month and day, each zero-padded.
    ''' </summary>
    Public ReadOnly Property ViewDeliveryStartYMD2nd() As String
        Get
            If p_dte2ndDeliveryStartYMD = Nothing Then Return ""
            ViewDeliveryStartYMD2nd = Format(p_dte2ndDeliveryStartYMD, "yyMMdd")
        End Get
    End Property

    Public Property DeliveryStaffID2nd() As Integer
        Get
            DeliveryStaffID2nd = p_int2ndDeliveryStaffID
        End Get
        Set(ByVal Value As Integer)
            p_int2ndDeliveryStaffID = Value
        End Set
    End Property

    Public Property BoxSettingYMD() As Date
        Get
            BoxSettingYMD = p_dteBoxSettingYMD
        End Get
        Set(ByVal Value As Date)
            p_dteBoxSettingYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewBoxSettingYMD() As String
        Get
            If p_dteBoxSettingYMD = Nothing Then Return ""
            ViewBoxSettingYMD = Format(p_dteBoxSettingYMD, "yyMMdd")
        End Get
    End Property
    Public Property BoxSettingEmp_ID() As Integer
        Get
            BoxSettingEmp_ID = p_intBoxSettingEmp_ID
        End Get
        Set(ByVal Value As Integer)
            p_intBoxSettingEmp_ID = Value
        End Set
    End Property
    Public Property BoxRecoveryYMD() As Date
        Get
            BoxRecoveryYMD = p_dteBoxRecoveryYMD
        End Get
        Set(ByVal Value As Date)
            p_dteBoxRecoveryYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewBoxRecoveryYMD() As String
        Get
            If p_dteBoxRecoveryYMD = Nothing Then Return ""
            ViewBoxRecoveryYMD = Format(p_dteBoxRecoveryYMD, "yyMMdd")
        End Get
    End Property

    Public Property BoxRecovery_Emp_ID() As Integer
        Get
            BoxRecovery_Emp_ID = p_intBoxRecovery_Emp_ID
        End Get
        Set(ByVal Value As Integer)
            p_intBoxRecovery_Emp_ID = Value
        End Set
    End Property
    Public Property BoxTypeID() As Integer
        Get
            BoxTypeID = p_intBoxTypeID
        End Get
        Set(ByVal Value As Integer)
            p_intBoxTypeID = Value
        End Set
    End Property
    Public Property BoxPositionDetail() As String
        Get
            BoxPositionDetail = p_strBoxPositionDetail
        End Get
        Set(ByVal Value As String)
            p_strBoxPositionDetail = Value
        End Set
    End Property
    'TblClientseikyuinfo
    'TaxKBNとZenKuriKBNを追加　2006/02/28
    Public Property TaxKBN() As Integer
        Get
            TaxKBN = p_intTaxKBN
        End Get
        Set(ByVal Value As Integer)
            p_intTaxKBN = Value
        End Set
    End Property
    Public Property ZenKuriKBN() As Integer
        Get
            ZenKuriKBN = p_intZenKuriKBN
        End Get
        Set(ByVal Value As Integer)
            p_intZenKuriKBN = Value
        End Set
    End Property
    Public Property SeikyuGroupID() As Integer
        Get
            SeikyuGroupID = p_intSeikyuGroupID
        End Get
        Set(ByVal Value As Integer)
            p_intSeikyuGroupID = Value
        End Set
    End Property
    Public Property SeikyuAtena() As String
        Get
            SeikyuAtena = p_strSeikyuAtena
        End Get
        Set(ByVal Value As String)
            p_strSeikyuAtena = Value
        End Set
    End Property
    Public Property SeikyuAddress() As String
        Get
            SeikyuAddress = p_strSeikyuAddress
        End Get
        Set(ByVal Value As String)
            p_strSeikyuAddress = Value
        End Set
    End Property
    Public Property SeikyuTel() As String
        Get
            SeikyuTel = p_strSeikyuTel
        End Get
        Set(ByVal Value As String)
            p_strSeikyuTel = Value
        End Set
    End Property
    Public Property SeikyuTekiyou() As String
        Get
            SeikyuTekiyou = p_strSeikyuTekiyou
        End Get
        Set(ByVal Value As String)
            p_strSeikyuTekiyou = Value
        End Set
    End Property
    Public Property SeikyuGassanKBN() As Integer
        Get
            SeikyuGassanKBN = p_intSeikyuGassanID
        End Get
        Set(ByVal Value As Integer)
            p_intSeikyuGassanID = Value
        End Set
    End Property

    Public Property GassanParentClientID() As Integer
        Get
            GassanParentClientID = p_intGassanParentClientID
        End Get
        Set(ByVal Value As Integer)
            p_intGassanParentClientID = Value
        End Set
    End Property
    Public Property GassanClientName() As String
        Get
            GassanClientName = p_strGassanName
        End Get
        Set(ByVal Value As String)
            p_strGassanName = Value
        End Set
    End Property

    Public Property GassanClientCD() As String
        Get
            GassanClientCD = p_strGassanClientCD
        End Get
        Set(ByVal Value As String)
            p_strGassanClientCD = Value
        End Set
    End Property

    Public Property SeikyuCommentID() As Integer
        Get
            SeikyuCommentID = p_intSeikyuCommentID
        End Get
        Set(ByVal Value As Integer)
            p_intSeikyuCommentID = Value
        End Set
    End Property

    Public Property SeikyuCommentYM() As Date
        Get
            SeikyuCommentYM = p_dteSeikyuCommentYM
        End Get
        Set(ByVal Value As Date)
            p_dteSeikyuCommentYM = Value
        End Set
    End Property
    ''' <summary>
    ''' Shows only year and month as four digits (yyMM), because the comment date is kept at month
    ''' level.
    ''' </summary>
    Public ReadOnly Property ViewSeikyuCommentYM() As String
        Get
            If p_dteSeikyuCommentYM = Nothing Then Return ""
            ViewSeikyuCommentYM = Format(p_dteSeikyuCommentYM, "yyMM")
        End Get
    End Property

    Public Property ParClientKBN() As Integer
        Get
            ParClientKBN = p_intParClientKBN
        End Get
        Set(ByVal Value As Integer)
            p_intParClientKBN = Value
        End Set
    End Property

    Public Property MeijiSeikyuKbn() As Integer
        Get
            MeijiSeikyuKbn = p_intMeijiSeikyuKbn
        End Get
        Set(ByVal Value As Integer)
            p_intMeijiSeikyuKbn = Value
        End Set
    End Property

    Public Property BankID() As Integer
        Get
            BankID = p_intBankID
        End Get
        Set(ByVal Value As Integer)
            p_intBankID = Value
        End Set
    End Property

    Public Property SitenID() As Integer
        Get
            SitenID = p_intSitenID
        End Get
        Set(ByVal Value As Integer)
            p_intSitenID = Value
        End Set
    End Property

    Public Property YokinType() As Integer
        Get
            YokinType = p_intYokinType
        End Get
        Set(ByVal Value As Integer)
            p_intYokinType = Value
        End Set
    End Property

    Public Property TutyoMark() As String
        Get
            TutyoMark = p_strTutyoMark
        End Get
        Set(ByVal Value As String)
            p_strTutyoMark = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns "" when the stored account number is empty and the stored text otherwise.
    ''' </summary>
    Public Property KouzaNo() As String
        Get
            If p_strKouzaNo = "" Then
                KouzaNo = ""
            Else
                KouzaNo = p_strKouzaNo
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                p_strKouzaNo = 0
            Else
                p_strKouzaNo = Value
            End If

        End Set
    End Property

    Public Property YokinClientName() As String
        Get
            YokinClientName = p_strYokinClientName
        End Get
        Set(ByVal Value As String)
            p_strYokinClientName = Value
        End Set
    End Property

    Public Property SinkiKbn() As Integer
        Get
            SinkiKbn = p_intSinkiKbn
        End Get
        Set(ByVal Value As Integer)
            p_intSinkiKbn = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the loaded SeiyakuKBN integer to its label: 0, 1 and 2 give the three enum labels, and
    ''' any other value gives "".
    ''' </summary>
    Public ReadOnly Property SeiyakuKBN_Str() As String
        Get
            Select Case p_intSeiyakuKBN
                Case enmSeiyakuKBN.KBN_SINKI
                    SeiyakuKBN_Str = "新規"
                Case enmSeiyakuKBN.KBN_KAIYAKU
                    SeiyakuKBN_Str = "解約"
                Case enmSeiyakuKBN.KBN_SAIKEIYAKU
                    SeiyakuKBN_Str = "再契約"
                Case Else
                    SeiyakuKBN_Str = ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' There is no setter. The value is set only when PS_SetClientData loads a row, and
    ''' PS_InitMember resets it to 0.
    ''' </summary>
    Public ReadOnly Property SeiyakuKBN() As enmSeiyakuKBN
        Get
            SeiyakuKBN = p_intSeiyakuKBN
        End Get
    End Property

    Public Property DealStartYMD() As Date
        Get
            DealStartYMD = p_dteDealStartYMD
        End Get
        Set(ByVal Value As Date)
            p_dteDealStartYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewDealStartYMD_YYMMDD() As String
        Get
            If p_dteDealStartYMD = Nothing Then Return ""
            ViewDealStartYMD_YYMMDD = Format(p_dteDealStartYMD, "yyMMdd")
        End Get
    End Property

    Public Property ContractYMD() As Date
        Get
            ContractYMD = p_dteContractYMD
        End Get
        Set(ByVal Value As Date)
            p_dteContractYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewContractYMD_YYMMDD() As String
        Get
            If p_dteContractYMD = Nothing Then Return ""
            ViewContractYMD_YYMMDD = Format(p_dteContractYMD, "yyMMdd")
        End Get
    End Property
    Public Property MainDeliStartYMD() As Date
        Get
            MainDeliStartYMD = p_dteMainDeliStartYMD
        End Get
        Set(ByVal Value As Date)
            p_dteMainDeliStartYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewMainDeliStartYMD_YYMMDD() As String
        Get
            If p_dteMainDeliStartYMD = Nothing Then Return ""
            ViewMainDeliStartYMD_YYMMDD = Format(p_dteMainDeliStartYMD, "yyMMdd")
        End Get
    End Property
    Public Property CancelYMD() As Date
        Get
            CancelYMD = p_dteCancelYMD
        End Get
        Set(ByVal Value As Date)
            p_dteCancelYMD = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other View properties, this one inserts slashes (yy/MM/dd). ViewCancelYMD_YYMMDD
    ''' below gives the compact form.
    ''' </summary>
    Public ReadOnly Property ViewCancelYMD() As String
        Get
            If p_dteCancelYMD = Nothing Then Return ""
            ViewCancelYMD = Format(p_dteCancelYMD, "yy/MM/dd")
        End Get
    End Property

    Public ReadOnly Property ViewCancelYMD_YYMMDD() As String
        Get
            If p_dteCancelYMD = Nothing Then Return ""
            ViewCancelYMD_YYMMDD = Format(p_dteCancelYMD, "yyMMdd")
        End Get
    End Property
    ''' <summary>
    ''' Gives the whole days from DealStartYMD to CancelYMD, or to the current clock time if no
    ''' cancel date is set. It returns 0 when DealStartYMD is unset. A deal started 30 days ago with
    ''' no cancel date returns 30.
    ''' </summary>
    Public ReadOnly Property TradeKikan() As Integer
        Get
            Dim intKikan As Integer
            If p_dteDealStartYMD = Nothing Then Return 0

            If p_dteCancelYMD = Nothing Then
                ' DateDiff counts day boundaries crossed, so the time of day in Now does not add a
                ' partial day.
                intKikan = DateDiff(DateInterval.Day, p_dteDealStartYMD, Now)
            Else
                intKikan = DateDiff(DateInterval.Day, p_dteDealStartYMD, p_dteCancelYMD)
            End If
            Return intKikan
        End Get
    End Property

    ''' <summary>
    ''' Always measures up to Now through PF_GetKikanYMD and ignores CancelYMD, unlike TradeKikan.
    ''' </summary>
    Public ReadOnly Property TradeKikanStr_YMD() As String
        Get
            TradeKikanStr_YMD = PF_GetKikanYMD(p_dteDealStartYMD, Now)
        End Get
    End Property

    ''' <summary>
    ''' Splits the span into years, months and days as text. It subtracts each counted unit from the
    ''' end date before counting the next, smaller unit. From the 10th of one month to the 25th of
    ''' the month two years and three months later gives "2年3ヶ月15日".
    ''' </summary>
    Private Function PF_GetKikanYMD(ByVal dteFrom As Date, ByVal dteTo As Date) As String
        Dim dteTime As Date
        Dim intKosuu As Integer
        Dim strKikan As String = ""

        dteTime = dteTo
        ' DateDiff with the Year interval counts calendar-year boundaries between the two dates,
        ' not completed years.
        intKosuu = DateDiff(DateInterval.Year, dteFrom, dteTo)
        strKikan = intKosuu & "年"

        If intKosuu > 0 Then
            ' Moves the end date back by the counted years so the month count covers only the
            ' remainder. The step is skipped when the count is 0.
            dteTime = DateAdd(DateInterval.Year, -intKosuu, dteTime)
        End If

        ' Counts months between the start and the year-adjusted end date. The month total is then
        ' removed in the same way before the days are counted.
        intKosuu = DateDiff(DateInterval.Month, dteFrom, dteTime)
        strKikan = strKikan & intKosuu & "ヶ月"

        If intKosuu > 0 Then
            dteTime = DateAdd(DateInterval.Month, -intKosuu, dteTime)
        End If

        ' Whatever remains after removing years and months is reported as days.
        intKosuu = DateDiff(DateInterval.Day, dteFrom, dteTime)
        strKikan = strKikan & intKosuu & "日"

        PF_GetKikanYMD = strKikan
    End Function

    Public Property ContractEmp_ID() As Integer
        Get
            ContractEmp_ID = p_intContractEmp_ID
        End Get
        Set(ByVal Value As Integer)
            p_intContractEmp_ID = Value
        End Set
    End Property

    Public Property CancelRiyuuID() As Integer
        Get
            CancelRiyuuID = p_intCancelRiyuuID
        End Get
        Set(ByVal Value As Integer)
            p_intCancelRiyuuID = Value
        End Set
    End Property

    Public Property ContractRiyuuID() As Integer
        Get
            ContractRiyuuID = p_intContractRiyuuID
        End Get
        Set(ByVal Value As Integer)
            p_intContractRiyuuID = Value
        End Set
    End Property

    Public Property RecontractYMD() As Date
        Get
            RecontractYMD = p_dteRecontractYMD
        End Get
        Set(ByVal Value As Date)
            p_dteRecontractYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewRecontractYMD() As String
        Get
            If p_dteRecontractYMD = Nothing Then Return ""
            ViewRecontractYMD = Format(p_dteRecontractYMD, "yyMMdd")
        End Get
    End Property

    Public Property ContractNotes() As String
        Get
            ContractNotes = p_ContractNotes
        End Get
        Set(ByVal Value As String)
            p_ContractNotes = Value
        End Set
    End Property


    Public Property IntroductionKbn() As Integer
        Get
            IntroductionKbn = p_intIntroductionKbn
        End Get
        Set(ByVal Value As Integer)
            p_intIntroductionKbn = Value
        End Set
    End Property
    Public Property IntroductionID() As Integer
        Get
            IntroductionID = p_intIntroductionID
        End Get
        Set(ByVal Value As Integer)
            p_intIntroductionID = Value
        End Set
    End Property
    Public Property IntroductionName() As String
        Get
            IntroductionName = p_strIntroductionName
        End Get
        Set(ByVal Value As String)
            p_strIntroductionName = Value
        End Set
    End Property
    ''' <summary>
    ''' Same previous-value tracking as DeliveryId: each assignment first copies the old collect ID
    ''' into p_intCollectPrevId.
    ''' </summary>
    Public Property CollectId() As Integer
        Get
            CollectId = p_intCollectId
        End Get
        Set(ByVal Value As Integer)
            p_intCollectPrevId = p_intCollectId
            p_intCollectId = Value
        End Set
    End Property

    Public ReadOnly Property CollectPrevId() As Integer
        Get
            CollectPrevId = p_intCollectPrevId
        End Get
    End Property

    ''' <summary>
    ''' Each assignment first copies the old collect order into p_intCollectPrevJun.
    ''' </summary>
    Public Property CollectJun() As Integer
        Get
            CollectJun = p_intCollectJun
        End Get
        Set(ByVal Value As Integer)
            p_intCollectPrevJun = p_intCollectJun
            p_intCollectJun = Value
        End Set
    End Property

    Public ReadOnly Property CollectPrevJun() As Integer
        Get
            CollectPrevJun = p_intCollectPrevJun
        End Get
    End Property


    Public Property CollectComment() As String
        Get
            CollectComment = p_strCollectComment
        End Get
        Set(ByVal Value As String)
            p_strCollectComment = Value
        End Set
    End Property

    Public Property CollectStartYMD() As Date
        Get
            CollectStartYMD = p_dteCollectStartYMD
        End Get
        Set(ByVal Value As Date)
            p_dteCollectStartYMD = Value
        End Set
    End Property
    Public ReadOnly Property ViewCollectStartYMD() As String
        Get
            If p_dteCollectStartYMD = Nothing Then Return ""
            ViewCollectStartYMD = Format(p_dteCollectStartYMD, "yyMMdd")
        End Get
    End Property
    ''' <summary>
    ''' Returns the ClientCD of the client after this one on the delivery route, or "" when none is
    ''' found. It first looks for DeliveryJun + 1 on the same course. If that finds nothing, it
    ''' takes the first client of the next course in Course_CD order. DeliveryId, DeliveryJun and
    ''' ShopID must already be set. GetClient does not fill ShopID.
    ''' </summary>
    Public ReadOnly Property NextClient() As String
        Get
            Dim strClientCD As String = ""

            ' An empty result means no undeleted client has that exact order number. A gap in the
            ' numbering therefore also triggers the move to the next course.
            strClientCD = PF_GetClientJun(p_intDeliveryJun + 1, p_intShopID)
            If strClientCD = "" Then
                ' JUN_NEXT makes the course lookup take the following course and sorts its clients
                ' ascending, so the lowest DeliveryJun is returned.
                Return PF_GetNextCourseDeliveryJun(JUN_NEXT, p_intShopID)
            Else
                Return strClientCD
            End If
        End Get
    End Property
    ''' <summary>
    ''' Mirror of NextClient. It tries DeliveryJun - 1 on the current course, then the last client,
    ''' by descending DeliveryJun, of the preceding course.
    ''' </summary>
    Public ReadOnly Property PrevClient() As String
        Get
            Dim strClientCD As String = ""

            strClientCD = PF_GetClientJun(p_intDeliveryJun - 1, p_intShopID)
            If strClientCD = "" Then
                Return PF_GetNextCourseDeliveryJun(JUN_PREV, p_intShopID)
            Else
                Return strClientCD
            End If
        End Get
    End Property
    ''' <summary>
    ''' Loads the undeleted client whose ClientCD matches strSearchClientCD into the fields, along
    ''' with its delivery, billing-info and agreement columns. Fields the query does not supply,
    ''' such as bank or billing-address details, keep their earlier values, and Clear resets them.
    ''' When no row matches, or the connection or read fails, the fields are left as they were.
    ''' </summary>
    Public Sub GetClient(ByVal strSearchClientCD As String, ByVal intShopID As Integer)
        Dim DB As New clsDB
        Dim DBreader As OdbcDataReader = Nothing
        Dim intCnt As Integer = 0
        Dim sSql As String

        ' 清掃会社の汎用データビューの変更に伴って
        ' SQL文を変更する
        If g_strDataSource = "DMC For Access" Then
            ' Access用
            sSql = "SELECT TblClient.ClientID, TblClient.ClientCD, TblClient.ClientName, TblClient.ClientKanaName,"
            sSql = sSql & " TblClient.Tel1, TblClient.Tel2, TblClient.Yubin, TblClient.Address1, TblClient.Address2,"
            sSql = sSql & " TblClient.CollectComment, TblClient.SeiyakuKBN, TblClient.HoliDayDeliveryTypeID,"
            sSql = sSql & " TblClientDelivery.DeliveryID, TblClientDelivery.DeliveryJun,TblClientDelivery.Notes1,"
            sSql = sSql & " TblClientDelivery.DeliveryStartYMD, TblClientDelivery.BoxPosition,"
            sSql = sSql & " TblClientDelivery.MapNo, "
            sSql = sSql & " TblClientDelivery.DeliveryId2nd, "
            sSql = sSql & " TblClientSeikyuInfo.TaxKBN, TblClientSeikyuInfo.ZenKuriKBN, TblClientSeikyuInfo.ParClientID, "
            sSql = sSql & " TblClientSeikyuInfo.ParClientKBN, TblClientSeikyuInfo.GassanKBN, TblClientSeikyuInfo.MeijiSeikyuKbn,"
            sSql = sSql & " TblClientAgreement.DealStartYMD, TblClientAgreement.ContractYMD, "
            sSql = sSql & " TblClientAgreement.MainDeliStartYMD, TblClientAgreement.CancelYMD, "
            sSql = sSql & " TblClientAgreement.CancelRiyuuID, TblClientAgreement.ContractEmp_ID, TblClientAgreement.ContractRiyuuID"
            ' The Access branch joins the client table to three related tables with LEFT JOINs. A
            ' client row is therefore returned even when a related row is missing, and those
            ' columns then come back null. The parentheses nest the joins in the form Access
            ' requires for more than one join.
            sSql = sSql & " FROM ((TblClient LEFT JOIN TblClientDelivery "
            sSql = sSql & " ON TblClient.ClientID = TblClientDelivery.ClientID"
            ' In the 1.6 version series, each join also matches on ShopID in addition to ClientID
            ' and HanbaitenID.
            If gstrVersionSeries = "1.6" Then
                sSql = sSql & " AND TblClient.ShopID = TblClientDelivery.ShopID"
            End If
            sSql = sSql & " AND TblClient.HanbaitenID = TblClientDelivery.HanbaitenID)"
            sSql = sSql & " LEFT JOIN TblClientSeikyuInfo "
            sSql = sSql & " ON TblClient.ClientID = TblClientSeikyuInfo.ClientID"
            If gstrVersionSeries = "1.6" Then
                sSql = sSql & " AND TblClient.ShopID = TblClientSeikyuInfo.ShopID"
            End If
            sSql = sSql & " AND TblClient.HanbaitenID = TblClientSeikyuInfo.HanbaitenID)"
            sSql = sSql & " LEFT JOIN TblClientAgreement "
            sSql = sSql & " ON TblClient.ClientID = TblClientAgreement.ClientID"
            If gstrVersionSeries = "1.6" Then
                sSql = sSql & " AND TblClient.ShopID = TblClientAgreement.ShopID"
            End If
            sSql = sSql & " AND TblClient.HanbaitenID = TblClientAgreement.HanbaitenID"

            ' The client code is embedded in quotes after passing through GF_SingleQuato. Deleted
            ' clients are excluded by DEL_FLG = 0.
            sSql = sSql & " WHERE TblClient.ClientCd = '" & GF_SingleQuato(strSearchClientCD) & "'"
            sSql = sSql & " AND TblClient.DEL_FLG = 0"
            If gstrVersionSeries = "1.6" Then
                ' In this Access branch, the shop filter is the constant 1 and intShopID is never
                ' used.
                sSql = sSql & " AND TblClient.ShopID = 1"
            End If
            sSql = sSql & " AND TblClient.HanbaitenID = " & gintHanbaitenId & ";"
        Else
            ' SQL Server用
            sSql = "SELECT * FROM V_BaseClientData"
            ' The other data source reads from the V_BaseClientData view with the same client-code
            ' and DEL-free lookup. Its shop and HanbaitenID column names depend on the version
            ' series.
            sSql = sSql & " WHERE ClientCd = '" & GF_SingleQuato(strSearchClientCD) & "'"
            If gstrVersionSeries = "1.6" Then
                ' With the 1.6 series, the caller's intShopID is used only when g_MltiBasedFlg is
                ' set. Otherwise the shop is fixed to 1.
                If (g_MltiBasedFlg = True) Then
                    sSql = sSql & " AND C_ShopID = " & intShopID
                Else
                    sSql = sSql & " AND C_ShopID = 1"
                End If
            End If
            ' The 1.6 view exposes the client's HanbaitenID as C_HanbaitenID, while other versions
            ' use the plain HanbaitenID column.
            If gstrVersionSeries = "1.6" Then
                sSql = sSql & " AND C_HanbaitenID = " & gintHanbaitenId & ";"
            Else
                sSql = sSql & " AND HanbaitenID = " & gintHanbaitenId & ";"
            End If

        End If

        Try
            ' Exit Sub inside the Try still runs the Finally block, so the reader and connection
            ' are closed on these early exits too.
            If DB.GF_DBOpen = False Then Exit Sub
            If DB.GF_DBReader(sSql, DBreader, CType(-1, CommandBehavior)) = False Then Exit Sub

            ' The fields are filled only after the reader opens. An exception raised while reading
            ' is caught, and fields already assigned before it keep their new values.
            Call PS_SetClientData(DBreader)

        Catch ex As Exception

        Finally
            ' The reader is closed before the connection.
            DB.GS_DRClose(DBreader)
            DB.GS_DBClose()
        End Try
    End Sub

    ''' <summary>
    ''' Copies each returned row into the fields. When several rows come back, for example from more
    ''' than one matching delivery row in the joins, the last row read wins. Columns are addressed
    ''' by name, so both query branches must return these exact column names.
    ''' </summary>
    Private Sub PS_SetClientData(ByVal DBreader As OdbcDataReader)
        With DBreader
            Do Until DBreader.Read = False
                'GetClient内で行う
                p_intClientID = GS_NullToIIf(.Item("ClientID"), 0)
                p_strClientCD = IIf(Not IsDBNull(.Item("ClientCD")), .Item("ClientCD"), "")
                p_strName = IIf(Not IsDBNull(.Item("ClientName")), .Item("ClientName"), "")
                p_strKanaName = GS_NullToIIf(.Item("ClientKanaName"), "")
                p_strTel1 = GS_NullToIIf(.Item("Tel1"), "")
                p_strTel2 = GS_NullToIIf(.Item("Tel2"), "")
                p_strYubin = GS_NullToIIf(.Item("Yubin"), "")
                p_strAddress1 = GS_NullToIIf(.Item("Address1"), "")
                p_strAddress2 = GS_NullToIIf(.Item("Address2"), "")
                p_strCollectComment = GS_NullToIIf(.Item("CollectComment"), "")

                p_intHoliDayDeliveryTypeID = GS_NullToIIf(.Item("HoliDayDeliveryTypeID"), 0)

                ' These fields are written directly rather than through the DeliveryId and
                ' DeliveryJun setters. A load therefore leaves DeliveryPrevId and DeliveryPrevJun
                ' untouched.
                p_intDeliveryId = GS_NullToIIf(.Item("DeliveryId"), 0)
                p_intDeliveryJun = GS_NullToIIf(.Item("DeliveryJun"), 0)
                p_strDeliveryTekiyou1 = GS_NullToIIf(.Item("Notes1"), "")
                ' Date columns pass through GS_NullToIIf with a Nothing fallback and then
                ' GF_IntToDate before being stored in the Date fields.
                p_dteDeliveryStartYMD = GF_IntToDate(GS_NullToIIf(.Item("DeliveryStartYMD"), Nothing))
                p_strBoxPosition = GS_NullToIIf(.Item("BoxPosition"), "")
                p_strMapNo = GS_NullToIIf(.Item("MapNo"), "")
                p_int2ndDeliveryId = GS_NullToIIf(.Item("DeliveryId2nd"), 0)


                p_dteDealStartYMD = GF_IntToDate(GS_NullToIIf(.Item("DealStartYMD"), Nothing))
                p_dteContractYMD = GF_IntToDate(GS_NullToIIf(.Item("ContractYMD"), Nothing))
                p_dteMainDeliStartYMD = GF_IntToDate(GS_NullToIIf(.Item("MainDeliStartYMD"), Nothing))
                p_dteCancelYMD = GF_IntToDate(GS_NullToIIf(.Item("CancelYMD"), Nothing))
                p_intContractEmp_ID = GS_NullToIIf(.Item("ContractEmp_ID"), 0)
                p_intCancelRiyuuID = GS_NullToIIf(.Item("CancelRiyuuID"), 0)
                p_intContractRiyuuID = GS_NullToIIf(.Item("ContractRiyuuID"), 0)
                ' SeiyakuKBN has no setter, so this load is the only place it gets a value.
                p_intSeiyakuKBN = GS_NullToIIf(.Item("SeiyakuKBN"), 0)
                p_intParClientKBN = GS_NullToIIf(.Item("ParClientKBN"), 0)
                p_intGassanParentClientID = GS_NullToIIf(.Item("ParClientID"), 0)
                ' GassanKBN falls back to 2 rather than 0 when the column is null.
                p_intSeikyuGassanID = GS_NullToIIf(.Item("GassanKBN"), 2)
                p_intMeijiSeikyuKbn = GS_NullToIIf(.Item("MeijiSeikyuKbn"), 0)

                'ADD 2011/05/25 Ver5.1.0 ｶｽﾀﾑ版の場合、清掃会社の親会社が子会社になる。
                p_intPrevParClientKBN = p_intParClientKBN
                ' The loaded parent-client kind and parent client ID are copied into the Prev
                ' fields, so the values as loaded stay available after the current ones are
                ' changed.
                p_intPrevParentClientID = p_intGassanParentClientID
                'TblClientseikyuinfo
                'TaxKBNとZenKuriKBNを追加　2006/02/28
                p_intTaxKBN = IIf(Not IsDBNull(.Item("TaxKBN")), .Item("TaxKBN"), 0)
                p_intZenKuriKBN = IIf(Not IsDBNull(.Item("ZenKuriKBN")), .Item("ZenKuriKBN"), 0)

            Loop
        End With

    End Sub

    ''' <summary>
    ''' Returns the ClientCD of the undeleted client on the course in p_intDeliveryId whose
    ''' DeliveryJun equals intSearchDeliveryJun, or "" when there is none or the query fails. The
    ''' course comes from the field, not from a parameter.
    ''' </summary>
    Private Function PF_GetClientJun(ByVal intSearchDeliveryJun As Integer, ByVal intShopID As Integer) As String
        Dim DB As New clsDB
        Dim DBreader As OdbcDataReader = Nothing
        Dim intCnt As Integer = 0
        Dim sSql As String
        Dim strRetClientCD As String = ""

        sSql = "SELECT ClientCD FROM TblClientDelivery INNER JOIN TblClient"
        sSql = sSql & " ON TblClientDelivery.ClientID = TblClient.ClientID"
        sSql = sSql & " AND TblClientDelivery.ShopID = TblClient.ShopID"
        sSql = sSql & " AND TblClientDelivery.HanbaitenID = TblClient.HanbaitenID"
        ' Unlike GetClient, this query always joins on ShopID. The version and multi-base flags
        ' decide only whether the filter uses intShopID or the constant 1.
        sSql = sSql & " WHERE TblClientDelivery.DeliveryId = " & p_intDeliveryId
        sSql = sSql & " AND TblClient.DEL_FLG = 0"
        sSql = sSql & " AND TblClientDelivery.DeliveryJun = " & intSearchDeliveryJun
        If gstrVersionSeries = "1.6" Then
            If (g_MltiBasedFlg = True) Then
                sSql = sSql & " AND TblClientDelivery.ShopID = " & intShopID
            Else
                sSql = sSql & " AND TblClientDelivery.ShopID = 1"
            End If
        End If
        sSql = sSql & " AND TblClientDelivery.HanbaitenID = " & gintHanbaitenId

        Try
            If DB.GF_DBOpen = False Then Exit Try
            If DB.GF_DBReader(sSql, DBreader, CType(-1, CommandBehavior)) = False Then Exit Try

            With DBreader
                ' Every row is read and the last one is kept, so if two clients share an order
                ' number, the code returned is whichever the database lists last.
                Do Until DBreader.Read = False
                    strRetClientCD = IIf(Not IsDBNull(.Item("ClientCD")), .Item("ClientCD"), "")
                Loop
            End With

        Catch ex As Exception

        Finally
            DB.GS_DRClose(DBreader)
            DB.GS_DBClose()
        End Try
        Return strRetClientCD
    End Function
    ''' <summary>
    ''' Finds the neighbouring course with PF_GetClientNextCourse. It then returns the ClientCD of
    ''' that course's first client for JUN_NEXT, or its last client otherwise, by DeliveryJun. It
    ''' returns "" when the query yields no row or fails.
    ''' </summary>
    Private Function PF_GetNextCourseDeliveryJun(ByVal intNextPrevNum As Integer, ByVal intShopID As Integer) As String
        Dim DB As New clsDB
        Dim DBreader As OdbcDataReader = Nothing
        Dim sSql As String
        Dim intNextCourseID As Integer = 0

        Dim strRetClientCD As String = ""

        ' A result of 0 means the current course is not in the course list or has no neighbour in
        ' that direction. The query below still runs with DeliveryId = 0.
        intNextCourseID = PF_GetClientNextCourse(p_intDeliveryId, intNextPrevNum, intShopID)

        sSql = "SELECT ClientCD FROM TblClientDelivery INNER JOIN TblClient"
        sSql = sSql & " ON TblClientDelivery.ClientID = TblClient.ClientID"
        sSql = sSql & " AND TblClientDelivery.ShopID = TblClient.ShopID"
        sSql = sSql & " AND TblClientDelivery.HanbaitenID = TblClient.HanbaitenID"
        sSql = sSql & " WHERE TblClientDelivery.DeliveryId = " & intNextCourseID
        sSql = sSql & " AND TblClient.DEL_FLG = 0"
        If gstrVersionSeries = "1.6" Then
            If (g_MltiBasedFlg = True) Then
                sSql = sSql & " AND TblClientDelivery.ShopID = " & intShopID
            Else
                sSql = sSql & " AND TblClientDelivery.ShopID = 1"
            End If
        End If
        sSql = sSql & " AND TblClientDelivery.HanbaitenID = " & gintHanbaitenId

        ' Only the first row is read below, so the sort direction alone decides whether the lowest
        ' or the highest DeliveryJun is returned.
        If intNextPrevNum = JUN_NEXT Then
            sSql = sSql & " ORDER BY DeliveryJun"
        Else
            sSql = sSql & " ORDER BY DeliveryJun DESC"
        End If

        Try
            If DB.GF_DBOpen = False Then Exit Try
            If DB.GF_DBReader(sSql, DBreader, CType(-1, CommandBehavior)) = False Then Exit Try

            With DBreader
                If DBreader.Read = True Then
                    strRetClientCD = GS_NullToIIf(.Item("ClientCD"), "")
                End If
            End With

        Catch ex As Exception

        Finally
            DB.GS_DRClose(DBreader)
            DB.GS_DBClose()
        End Try
        Return strRetClientCD
    End Function
    ''' <summary>
    ''' Returns the ID of the course that sits intNextPrevNum positions away from intDeliveryID in a
    ''' list of routed courses sorted by Course_CD. It returns 0 when intDeliveryID is not in the
    ''' list, the step would leave the list, or the query fails. With course IDs ordered 7, 3, 9,
    ''' asking from 3 with JUN_NEXT gives 9, and asking from 9 gives 0.
    ''' </summary>
    Private Function PF_GetClientNextCourse(ByVal intDeliveryID As Integer, ByVal intNextPrevNum As Integer, ByVal intShopID As Integer) As Integer
        Dim DB As New clsDB
        Dim DBreader As OdbcDataReader = Nothing
        Dim sSql As String
        Dim i As Integer
        Dim strCourseCD() As String = Nothing
        Dim intCourseID() As Integer = Nothing
        Dim intMaxCourse As Integer = 0
        Dim intNextCourse As Integer = 0

        sSql = "SELECT Course_ID, Course_CD FROM MstCourse"

        ' The shop condition is added to the join only under the 1.6 series. With multi-base on,
        ' it is added only when g_MltiBasedMasterFlg is also set. With multi-base off, it is
        ' always added.
        sSql = sSql & " LEFT JOIN TblClientDelivery ON MstCourse.Course_ID = TblClientDelivery.DeliveryID"
        If gstrVersionSeries = "1.6" Then
            If (g_MltiBasedFlg = True) Then
                If (g_MltiBasedMasterFlg = True) Then
                    sSql = sSql & " AND MstCourse.Course_ShopID = TblClientDelivery.ShopID"
                End If
            Else
                sSql = sSql & " AND MstCourse.Course_ShopID = TblClientDelivery.ShopID"
            End If
        End If

        sSql = sSql & " AND MstCourse.HanbaitenID = TblClientDelivery.HanbaitenID"
        ' Requiring ClientID > 0 on the joined delivery table drops courses that have no delivery
        ' rows, so only Course_Kubun 0 courses that carry clients take part.
        sSql = sSql & " WHERE Course_Kubun = 0"
        sSql = sSql & " AND ClientID > 0"
        ' Under 1.6 with multi-base on, delivery rows are filtered by the caller's shop, and the
        ' courses are filtered by that shop only when the master flag is set, otherwise by shop 1.
        ' With multi-base off, both are fixed to shop 1.
        If gstrVersionSeries = "1.6" Then
            If (g_MltiBasedFlg = True) Then
                If (g_MltiBasedMasterFlg = True) Then
                    sSql = sSql & " AND MstCourse.Course_ShopID = " & intShopID
                    sSql = sSql & " AND TblClientDelivery.ShopID = " & intShopID
                Else
                    sSql = sSql & " AND MstCourse.Course_ShopID = 1"
                    sSql = sSql & " AND TblClientDelivery.ShopID = " & intShopID
                End If
            Else
                sSql = sSql & " AND MstCourse.Course_ShopID = 1"
                sSql = sSql & " AND TblClientDelivery.ShopID = 1"
            End If
        End If
        sSql = sSql & " AND MstCourse.HanbaitenID = " & gintHanbaitenId

        ' Grouping collapses the one-row-per-delivery join back to one row per course, and sorting
        ' by Course_CD sets the order used for next and previous.
        sSql = sSql & " GROUP By Course_ID, Course_CD"
        sSql = sSql & " ORDER BY Course_CD"

        Try
            If DB.GF_DBOpen = False Then Exit Try
            If DB.GF_DBReader(sSql, DBreader, CType(-1, CommandBehavior)) = False Then Exit Try

            With DBreader
                ' The arrays grow by one element per row with ReDim Preserve. intMaxCourse ends as
                ' the number of courses read.
                Do Until DBreader.Read = False
                    ReDim Preserve strCourseCD(intMaxCourse)
                    ReDim Preserve intCourseID(intMaxCourse)
                    strCourseCD(intMaxCourse) = GS_NullToIIf(.Item("Course_CD"), "")
                    intCourseID(intMaxCourse) = GS_NullToIIf(.Item("Course_ID"), 0)
                    intMaxCourse = intMaxCourse + 1
                Loop

            End With

            ' The loop finds the current course's position. It returns the neighbour only when the
            ' target index falls within 0 to intMaxCourse - 1. Otherwise intNextCourse stays 0.
            For i = 0 To intMaxCourse - 1
                If intCourseID(i) = intDeliveryID Then
                    If (i + intNextPrevNum) >= 0 And (i + intNextPrevNum) < intMaxCourse Then
                        intNextCourse = intCourseID(i + intNextPrevNum)
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception

        Finally
            DB.GS_DRClose(DBreader)
            DB.GS_DBClose()
        End Try
        Return intNextCourse
    End Function
    ''' <summary>
    ''' Public entry to PS_InitMember. Calling it before GetClient keeps values from an earlier
    ''' client out of fields that the load does not overwrite.
    ''' </summary>
    Public Sub Clear()
        Call PS_InitMember()
    End Sub

    ''' <summary>
    ''' Resets strings to "", numbers to 0 and dates to Nothing, so the View properties show "" and
    ''' TradeKikan returns 0 afterwards. The Prev fields are zeroed along with their current values.
    ''' </summary>
    Private Sub PS_InitMember()
        p_strName = ""
        p_strClientCD = ""
        p_intClientID = 0
        p_strKanaName = ""
        p_intShopID = 0
        p_strAddress1 = ""
        p_strAddress2 = ""
        p_strYubin = ""
        p_intHoliDayDeliveryTypeID = 0
        p_strTel1 = ""
        p_strTel2 = ""
        p_strCollectComment = ""

        p_intDeliveryId = 0
        p_intDeliveryPrevId = 0
        p_intDeliveryJun = 0
        p_intDeliveryPrevJun = 0
        p_strDeliveryTekiyou1 = ""
        p_dteDeliveryStartYMD = Nothing
        p_strBoxPosition = ""
        p_strMapNo = ""
        p_int2ndDeliveryId = 0
        p_int2ndDeliveryJun = 0
        p_dte2ndDeliveryStartYMD = Nothing
        p_int2ndDeliveryStaffID = 0
        p_dte2ndDeliveryStaffYMD = Nothing
        p_dteBoxSettingYMD = Nothing
        p_intBoxSettingEmp_ID = 0
        p_dteBoxRecoveryYMD = Nothing
        p_intBoxRecovery_Emp_ID = 0
        p_intBoxTypeID = 0
        p_strBoxPositionDetail = ""

        p_intSeikyuGroupID = 0
        p_strSeikyuAtena = ""
        p_strSeikyuAddress = ""
        p_strSeikyuTel = ""
        p_strSeikyuTekiyou = ""
        p_intSeikyuGassanID = 0
        p_intGassanParentClientID = 0
        p_strGassanName = ""
        p_strGassanClientCD = ""
        p_intSeikyuCommentID = 0
        p_dteSeikyuCommentYM = Nothing
        p_intParClientKBN = 0
        p_intPrevParClientKBN = 0
        p_intPrevParentClientID = 0

        p_dteDealStartYMD = Nothing
        p_dteContractYMD = Nothing
        p_dteMainDeliStartYMD = Nothing
        p_dteCancelYMD = Nothing
        p_intContractEmp_ID = 0
        p_intCancelRiyuuID = 0
        p_intContractRiyuuID = 0
        p_dteRecontractYMD = Nothing
        p_ContractNotes = ""
        p_intSeiyakuKBN = 0
        p_intIntroductionKbn = 0
        p_intIntroductionID = 0
        p_strIntroductionName = ""
        p_intBankID = 0
        p_intSitenID = 0
        p_intYokinType = 0
        p_strKouzaNo = ""
        p_strYokinClientName = ""
        ' SinkiKbn goes back to 1, not 0, matching its field initializer.
        p_intSinkiKbn = 1

        '定期
        p_strTutyoMark = ""
        p_intCollectId = 0
        p_intCollectPrevId = 0
        p_intCollectJun = 0
        p_intCollectPrevJun = 0
        p_dteCollectStartYMD = Nothing

        p_intTaxKBN = 0
        p_intZenKuriKBN = 0
    End Sub
End Class
