' Loads the dealer's tax rate rows from MstTaxRate into a private array sorted by start date, then
' answers lookups for the rate in force on a given yyyymmdd date. Get_TaxRateInfo must run before
' Get_TaxRate, which only reads the array it fills and returns False while the array is still
' Nothing. The lookup walks the array from its end, so it depends on the ascending start-date
' order of the load.
Imports System.Data.Odbc

''' <summary>
''' 税率情報を格納する
''' </summary>
Public Class clsTaxRateInfo
    ''' <summary>
    ''' 税率情報の構造体
    ''' </summary>
    Private Structure TaxRateInfo
        Public StartYMD As Integer
        Public TaxRate As Integer
        Public TaxRateKbn As Integer
    End Structure

    ''' <summary>
    ''' 税率情報
    ''' </summary>
    Private sttTaxRate() As TaxRateInfo

    ''' <summary>
    ''' 税率情報を全て取得し、構造体に格納する
    ''' </summary>
    Public Function Get_TaxRateInfo(ByVal intShopID As Integer) As Boolean
        Dim i As Integer = 0
        Dim cnDB As clsDB = New clsDB
        Dim OdrDataRd As OdbcDataReader = Nothing

        'SQL文の設定
        Dim SQL As String = "Select * "
        SQL &= "From MstTaxRate "
        ' The dealer filter uses the global gintHanbaitenId. intShopID is used only when
        ' gstrVersionSeries is "1.6" and both multi-base flags are True; otherwise series 1.6
        ' reads ShopID 1, and other series add no ShopID filter.
        SQL &= "Where HanbaitenId = " & gintHanbaitenId
        SQL &= " AND DEL_FLG = 0"
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    SQL &= " AND ShopID = " & intShopID & " "
                Else
                    SQL &= " AND ShopID = 1 "
                End If
            Else
                SQL &= " AND ShopID = 1 "
            End If
        End If
        SQL &= " Order By TaxRate_StartYMD"

        Try
            'DBオープン
            If cnDB.GF_DBOpen = False Then
                Get_TaxRateInfo = False
                Exit Function
            End If

            'データ取得
            If cnDB.GF_DBReader(SQL, OdrDataRd, CType(-1, CommandBehavior)) = False Then
                Get_TaxRateInfo = False
                Exit Function
            End If

            While OdrDataRd.Read()
                ' The array grows by one slot per row read, so three rows end as indices 0 to 2.
                ReDim Preserve sttTaxRate(i)

                sttTaxRate(i).StartYMD = CInt(OdrDataRd.Item("TaxRate_StartYMD"))
                sttTaxRate(i).TaxRate = CInt(OdrDataRd.Item("TaxRate"))
                sttTaxRate(i).TaxRateKbn = CInt(OdrDataRd.Item("TaxRateKbn"))

                i = i + 1
            End While

        Catch ex As Exception
            ' Returning False here still runs Finally, which closes the reader and connection;
            ' rows stored before the error stay in the array.
            Get_TaxRateInfo = False

            Exit Function
        Finally
            'DBクローズ
            cnDB.GS_DRClose(OdrDataRd)
            cnDB.GS_DBClose()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' 指定された年月日の税率を返す
    ''' </summary>
    Public Function Get_TaxRate(ByVal intYMD As Integer, _
                                ByRef intRate As Integer, _
                                Optional ByVal intTaxRateKbn As Integer = 2) As Boolean
        Dim i As Integer = 0
        Dim intMax As Integer = 0
        Dim intTaxRate As Integer = 0

        '取得する税率区分を確認する
        If intTaxRateKbn = 1 And intYMD < 20191001 Then
            intTaxRate = 2      '2019年10月より前は標準税率（軽減税率は無い）
        Else
            intTaxRate = intTaxRateKbn
        End If

        If sttTaxRate Is Nothing Then
            Return False
        End If

        intMax = UBound(sttTaxRate)
        ' Scanning from the latest start finds the newest row not after intYMD. With rows starting
        ' 20140401 and 20191001, intYMD 20190930 skips the second row and matches the first.
        For i = intMax To 0 Step -1
            If sttTaxRate(i).TaxRateKbn = intTaxRate And _
                sttTaxRate(i).StartYMD <= intYMD Then
                intRate = sttTaxRate(i).TaxRate
                Return True
            End If
        Next
        ' Reached when no row of the requested kind starts on or before intYMD; intRate is left
        ' unchanged.
        Return False
    End Function

End Class
