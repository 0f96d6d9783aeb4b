' Holds the fixed Japanese text for the confirmation, warning and validation prompts of a customer
' ledger, its contract, spot, rest-period and consultation sub-screens, support master
' maintenance, database restore, shop switching and option settings, plus seven thin wrappers that
' show a string in a MsgBox under one shared caption. The constants are plain strings; a caller
' picks one and hands it to the wrapper whose buttons match the wording. Some strings begin
' mid-sentence and read correctly only once a name, shop or date is put in front of them. The
' wrappers differ only in the MsgBoxStyle flags they combine, and they return the MsgBoxResult
' unchanged, so the caller decides what each button means. Nothing here keeps state between calls.
Option Explicit On

''' <summary>
''' Being a Module, every Public constant and function here is shared and can be used from anywhere
''' in the project without qualifying it by the module name.
''' </summary>
Public Module Mod_MSG

    ''' <summary>
    ''' Declared without an access modifier, so it is private to this module; each wrapper passes it
    ''' as the dialog caption, so changing it retitles every box those wrappers show.
    ''' </summary>
    Const TITLE_INFO = "確認メッセージ"

    '##### 台帳画面を閉じてから終了してください。 ###########################
    Public Const INFO_MSG_CMN_001 As String = "台帳画面を閉じてから終了してください。"

    '##### 過去参照中なので登録処理は行えません。 ###########################
    Public Const INFO_MSG_KAKOSANSYO_ENTRY As String = "過去参照中なので登録処理は行えません。"

    '##### 過去参照中なので処理を行えません。 ###########################
    Public Const INFO_MSG_KAKOSANSYO_OTHER As String = "過去参照中なので処理を行えません。"

    '##### 既にリストに存在している商品の追加はスキップされました。 ###########################
    Public Const MSG_INFO_ERR_SKIP_SYOHIN As String = "既にリストに存在している商品の追加はスキップされました。"

    '##### 既にリストに存在している配達コースの追加はスキップされました。 ###########################
    Public Const MSG_INFO_ERR_SKIP_DELIVERY As String = "既にリストに存在している配達コースの追加はスキップされました。"

    'データ更新エラー
    Public Const INFO_MSG_UPDATE_ERR As String = "処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。"

    '#####　台帳画面　############################################################################
    '##### 変更されている項目があります。変更しますか? ###########################
    Public Const INFO_MSG_DAITYO_001 As String = "変更されている項目があります。" & vbCrLf & "変更しますか?"

    '##### 保存しました。 ###########################
    Public Const INFO_MSG_DAITYO_002 As String = "保存しました。"

    '##### さんのデータを削除します。よろしいですか? ###########################
    Public Const INFO_MSG_DAITYO_003 As String = "さん のデータを削除します。" & vbCrLf & "よろしいですか?"

    '##### 削除しました。 ###########################
    Public Const INFO_MSG_DAITYO_004 As String = "削除しました。"

    '##### 画面をクリアします。よろしいですか? ###########################
    Public Const INFO_MSG_DAITYO_005 As String = "画面をクリアします。" & vbCrLf & "よろしいですか?"

    '##### この顧客コードは登録されていません。新規登録しますか? ###########################
    Public Const INFO_MSG_DAITYO_006 As String = "この顧客コードは登録されていません。" & vbCrLf & "新規登録しますか?"

    '##### この顧客コードは合算の子顧客なため指定できません。 ###########################
    Public Const INFO_MSG_DAITYO_007 As String = "この顧客コードは合算の子顧客なため指定できません。"

    '##### 現在の内容は登録されていません。保存してから終了しますか？ ###########################
    Public Const INFO_MSG_DAITYO_008 As String = "現在の内容は登録されていません。保存してから終了しますか？" & vbCrLf & _
                                                 "　はい　　　：データを保存して終了" & vbCrLf & _
                                                 "　いいえ　　：データを破棄して終了" & vbCrLf & _
                                                 "　キャンセル：終了処理のキャンセル"

    '##### この顧客コードは存在しません。 ###########################
    Public Const INFO_MSG_DAITYO_009 As String = "この顧客コードは存在しません。"

    '##### 現在の内容は登録されていません。保存しますか？ ###########################
    Public Const INFO_MSG_DAITYO_010 As String = "現在の内容は登録されていません。保存しますか？" & vbCrLf & _
                                                 "　はい　　　：データの保存" & vbCrLf & _
                                                 "　いいえ　　：データを破棄して処理続行" & vbCrLf & _
                                                 "　キャンセル：この処理を行わない"

    '##### 削除出来ませんが... ###########################
    Public Const INFO_MSG_DAITYO_011 As String = "この内容で登録します。" & vbCrLf & "削除できませんがよろしいですか？"

    '##### 削除しました ###########################
    Public Const INFO_MSG_DAITYO_012 As String = "削除しました。"

    '##### 元に戻します ###########################
    Public Const INFO_MSG_DAITYO_013 As String = "現在の内容を変更前の状態に戻します。" & vbCrLf & _
                                                 "よろしいですか？"

    '##### 上書きします ###########################
    Public Const INFO_MSG_DAITYO_014 As String = "現在の内容で上書きします。" & vbCrLf & _
                                                 "よろしいですか？"

    '##### 配達コースを選択してください ###########################
    Public Const INFO_MSG_DAITYO_015 As String = "配達コースを選択してください。"

    ' 電話番号チェック
    Public Const INFO_MSG_DAITYO_016 As String = "この電話番号は重複しています。このまま使用しますか？" & vbCrLf & _
                        "　はい　　　：重複したまま使用する" & vbCrLf & _
                        "　いいえ　　：使用する前に電話番号情報の確認を行う" & vbCrLf & _
                        "　キャンセル：重複させないためにクリアする"

    '##### 現在の内容は登録されていません。保存してから新規登録をしますか？ ###########################
    Public Const INFO_MSG_DAITYO_017 As String = "現在の内容は登録されていません。保存してから新規登録をしますか？" & vbCrLf & _
                                                 "　はい　　　：データを保存してから新規登録" & vbCrLf & _
                                                 "　いいえ　　：データを破棄してから新規登録" & vbCrLf & _
                                                 "　キャンセル：新規登録処理のキャンセル"

    '##### 配達停止の場合は変更出来ない ###########################
    Public Const INFO_MSG_DAITYO_018 As String = "この商品は既に配達停止している為、変更は出来ません。"

    '##### 停止処理即の場合確認メッセージ　解約処理 ##################
    Public Const INFO_MSG_DAITYO_019 As String = "契約情報が全て停止になったので、解約処理を実行いたします。" & vbCrLf & _
                                                 "よろしいですか？"

    '##### 期間休かの場合確認メッセージ　解約処理 ##################
    Public Const INFO_MSG_DAITYO_020 As String = "期間休が解除されます。" & vbCrLf & _
                                                 "よろしいですか？"

    '##### 他店のお客様である場合確認メッセージ　##################
    Public Const INFO_MSG_DAITYO_021 As String = "この顧客コードは別の店舗にて登録されています。" & vbCrLf & _
                                                 "対象の顧客を表示しますか?"

    '##### 顧客台帳画面から半年以上後を指定場合 ##################
    Public Const INFO_MSG_DAITYO_022 As String = "入力された日付が半年以上後を指定しています。" & vbCrLf & _
                                                 "登録してよろしいですか？"

    '##### 必須項目検証 ###########################################################################

    Public Const EXC_MSG_DAITYO_001 As String = "顧客コードが入力されていません。"
    ''' <summary>
    ''' Required-field checks for the ledger form: each message names one field, so adding a field
    ''' means adding its own message rather than reusing a nearby one.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_002 As String = "顧客名が入力されていません。"
    Public Const EXC_MSG_DAITYO_003 As String = "顧客配達順が入力されていません。"
    Public Const EXC_MSG_DAITYO_004 As String = "配達コースが選択されていません。"
    Public Const EXC_MSG_DAITYO_005 As String = "取引開始日が入力されていません。"
    ''' <summary>
    ''' Differs from _005: that one reports an empty start date, this one a value that is present
    ''' but is not a date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_006 As String = "取引開始日は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_007 As String = "集金方法が選択されていません。"
    Public Const EXC_MSG_DAITYO_008 As String = "税区分が入力されていません。"
    Public Const EXC_MSG_DAITYO_009 As String = "前月繰越が入力されていません。"
    Public Const EXC_MSG_DAITYO_010 As String = "締日が入力されていません。"
    Public Const EXC_MSG_DAITYO_011 As String = "コース宅配開始日は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_012 As String = "成約開始日日付は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_013 As String = "コース宅配2開始日は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_014 As String = "BOX設置日日付は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_015 As String = "BOX回収日日付は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_016 As String = "再成約目標日付は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_017 As String = "集金開始日は日付を入力してください。"

    ''' <summary>
    ''' Says the offending characters have already been removed, then names the semicolon as the
    ''' character that cannot be entered.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_018 As String = "不正な文字がありましたので削除しました。" & vbCrLf & _
                                                "; は入力出来ません。"

    ''' <summary>
    ''' A second, stronger delete confirmation that asks whether the user really means it; the
    ''' wording fits an OK/Cancel box.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_019 As String = "この顧客を削除します。" & vbCrLf & _
                                                                    "本当によろしいですか？"

    ''' <summary>
    ''' A refusal rather than a question: the customer cannot be deleted while delivery data exists
    ''' for them.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_020 As String = "この顧客には納品データが存在しているため削除できません。"

    ''' <summary>
    ''' Date-order rule: the entered date may not be earlier than the transaction date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_021 As String = "取引年月日より前の日付は入力出来ません。"
    ''' <summary>
    ''' For a date that does not exist on the calendar, for example the 31st of a 30-day month.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_022 As String = "存在する年月日を入力してください。"

    ''' <summary>
    ''' Lower bound for an item date; _024 gives the upper bound and _027 states both bounds in one
    ''' message.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_023 As String = "配達開始日より前の日付は入力出来ません。"

    Public Const EXC_MSG_DAITYO_024 As String = "配達停止日より後の日付は入力出来ません。"

    ''' <summary>
    ''' Applies to a multi-item selection: if any selected item has a delivery start after its
    ''' delivery stop, the whole operation is refused, not just that item.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_025 As String = "選択されている商品内で配達開始日が配達停止日より後になっているものがあります。" & vbCrLf & _
                                                "処理を実行出来ません。"

    ''' <summary>
    ''' Also refuses the whole selection: a single item whose set period falls before its start date
    ''' or after its stop date blocks the run.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_026 As String = "設定期間が開始日よりも前、停止日よりも後に来ている商品があります。" & vbCrLf & _
                                                "処理を実行出来ません。"

    Public Const EXC_MSG_DAITYO_027 As String = "配達開始日より前/配達停止日より後ろの日付は入力出来ません。"

    ''' <summary>
    ''' The kana reading of the customer name; _029 to _034 cover the bank debit account fields
    ''' (bank, branch, passbook mark, account type, account number, holder name).
    ''' </summary>
    Public Const EXC_MSG_DAITYO_028 As String = "顧客名カナが入力されていません。"
    Public Const EXC_MSG_DAITYO_029 As String = "引落銀行名が入力されていません。"
    Public Const EXC_MSG_DAITYO_030 As String = "引落支店名が入力されていません。"
    Public Const EXC_MSG_DAITYO_031 As String = "通帳記号が入力されていません。"
    Public Const EXC_MSG_DAITYO_032 As String = "預金種目が入力されていません。"
    Public Const EXC_MSG_DAITYO_033 As String = "口座番号が入力されていません。"
    Public Const EXC_MSG_DAITYO_034 As String = "預金者名が入力されていません。"
    ''' <summary>
    ''' For an invalid year-month value in the billing comment.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_035 As String = "請求コメント年月の値が不正です。"

    ''' <summary>
    ''' Course start must fall on or after the contract start date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_036 As String = "コース開始日は成約開始日日付以降を入力してください。"
    ''' <summary>
    ''' Begins with a space and "さん", so a customer name has to be placed in front; it says the
    ''' customer is already on screen, so this screen closes and the existing one is shown.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_037 As String = " さんは既に表示されているため、本画面を終了し既存画面を表示します。"

    ''' <summary>
    ''' Both combined-billing messages begin with a space; this one requires linked customers to
    ''' share one collection method.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_038 As String = " 合算請求を行う場合は、同じ集金方法の顧客を設定してください。"           'VB6 from Ｈ19.10.11
    ''' <summary>
    ''' The companion rule: the collection method cannot be changed while combined billing is in
    ''' effect.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_039 As String = " 合算請求を行う場合は、集金方法変更は行えません。"                           'VB6 from Ｈ19.10.11

    'VB6来てないエラーコード
    Public Const EXC_MSG_DAITYO_040 As String = "1ヶ月以上過去の日付は入力出来ません。"
    ''' <summary>
    ''' The previous-month carry-over amount may only be entered when there are sales.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_041 As String = "売上がない場合は前月繰越額は入力できません。"
    ''' <summary>
    ''' Lower bound is the current month; _043 adds an upper bound of two months ahead, while
    ''' STOPITEM_004 allows one month back instead.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_042 As String = "当月度より前の日付は入力出来ません。"
    Public Const EXC_MSG_DAITYO_043 As String = "年月日が入力範囲外です。" & vbCrLf & _
                                                "当月～2ヶ月後の範囲内で入力して下さい。"
    ''' <summary>
    ''' Asks the user to save first and then repeat the collection-type change.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_044 As String = "保存してからもう一度回収種別変更を行ってください。"

#If True Then

    ''' <summary>
    ''' Because the #If condition is the constant True, this block is always compiled, exactly as if
    ''' the directives were absent.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_045 As String = "この商品が完全に削除されます。" & vbCrLf & _
                                                "本当によろしいですか？"

    ''' <summary>
    ''' Reports that an external map program could not be started.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_046 As String = "MAPシステムが起動できませんでした。"

#End If

#If True Then
    ''' <summary>
    ''' Concurrency warning: the customer record was changed on another PC or in another screen, and
    ''' saving now may discard those edits; it ends with a continue question suited to OK/Cancel.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_047 As String = "別PC もしくは 別画面 で顧客データが変更されています。" & vbCrLf & _
                                                    "このまま保存を行うと、別の場所での修正が破棄される可能性があります。" & vbCrLf & _
                                                    "処理を続行いたしますか？"

    ''' <summary>
    ''' A combined-billing parent customer cannot be cancelled until combined billing is removed; it
    ''' also warns that a customer with no items is treated as cancelled.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_048 As String = "合算親顧客は解約できません。解約したい場合は、合算請求を解除後再び解約してください。" & vbCrLf & _
                                                    "また、商品がない顧客は解約とみなされるので注意してください。"
#End If

    ''' <summary>
    ''' Saving is refused because the user cancelled the cancellation step.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_049 As String = "解約処理がキャンセルされたので、保存できません。"

    ''' <summary>
    ''' Collection-side counterparts of the delivery course and order checks: _050 for the course,
    ''' _051 for the order.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_050 As String = "集金コースが選択されていません。"
    Public Const EXC_MSG_DAITYO_051 As String = "集金順が入力されていません。"

    '#####　成約台帳　############################################################################

    Public Const EXC_MSG_DAITYO_ADDCONTRACT_001 As String = "商品コードが入力されていません。"
    ''' <summary>
    ''' Required fields of the contract entry form; _007 and _008 cover an unknown item code and an
    ''' item without a registered pattern.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_002 As String = "単価が入力されていません。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_003 As String = "配達パターンが入力されていません。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_004 As String = "祭日休配が入力されていません。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_005 As String = "日付を入力してください。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_006 As String = "商品種別が入力されていません。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_007 As String = "この商品コードは存在しません。"
    ''' <summary>
    ''' Delivery start must be on or after the re-contract date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_008 As String = "商品パターンが登録されていません。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_009 As String = "配達開始日は再成約年月日以降の日付を入力してください。"

    ''' <summary>
    ''' Begins with "on or after", so a date or field label must be put in front; _011 is the "on or
    ''' before" counterpart.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_010 As String = "以降の日付を入力してください。"
    Public Const EXC_MSG_DAITYO_ADDCONTRACT_011 As String = "以前の日付を入力してください。"


    '#####　スポット　############################################################################

    Public Const EXC_MSG_DAITYO_ADDSPOT_001 As String = "個数が入力されていません。"
    ''' <summary>
    ''' Same text as ADDCONTRACT_005 and MEMO_001, kept as separate constants for each screen.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_ADDSPOT_002 As String = "日付を入力してください。"

    '#####　金額修正　############################################################################

    Public Const EXC_MSG_DAITYO_CLSLOWER_001 As String = "変更日前のデータが変更される可能性があります。" & vbCrLf & _
                                                                                    "よろしいですか?"

    '#####　期間休　############################################################################

    Public Const EXC_MSG_DAITYO_RESTDELIVERY_001 As String = "開始日付を入力してください。"
    ''' <summary>
    ''' For the period-rest form, both dates are required and _003 needs the end strictly later than
    ''' the start, so an equal pair is rejected by the wording.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_RESTDELIVERY_002 As String = "終了日付を入力してください。"
    Public Const EXC_MSG_DAITYO_RESTDELIVERY_003 As String = "終了日付は開始日付よりも後を入力してください。"

    '#####　配達パターン登録　########################################################################

    Public Const EXC_MSG_DAITYO_DELIVERYPATTERN_001 As String = "週が指定されていません。"

    '#####　メモ　############################################################################

    Public Const EXC_MSG_DAITYO_MEMO_001 As String = "日付を入力してください。"

    '#####　相談台帳　############################################################################
    Public Const EXC_MSG_DAITYO_CLIENTSP_001 As String = "対応日付が入力されていません。"
    ''' <summary>
    ''' Required fields of the consultation ledger: response date, response time, content category,
    ''' staff member and content detail.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_CLIENTSP_002 As String = "対応時間が入力されていません。"
    Public Const EXC_MSG_DAITYO_CLIENTSP_003 As String = "内容区分が選択されていません。"
    Public Const EXC_MSG_DAITYO_CLIENTSP_004 As String = "対応者が選択されていません。"
    Public Const EXC_MSG_DAITYO_CLIENTSP_005 As String = "内容詳細が入力されていません。"

    '#####　商品停止期間別　############################################################################

    Public Const EXC_MSG_DAITYO_STOPITEM_001 As String = "年が入力されていません。"
    ''' <summary>
    ''' Year, month and day are checked one at a time before _004 checks the assembled date's range.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_STOPITEM_002 As String = "月が入力されていません。"
    Public Const EXC_MSG_DAITYO_STOPITEM_003 As String = "日が入力されていません。"
    ''' <summary>
    ''' Window is one month back to two months ahead, wider at the start than DAITYO_043, which
    ''' begins at the current month.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_STOPITEM_004 As String = "年月日が入力範囲外です。" & vbCrLf & _
                                                            "1ヶ月前～2ヶ月後の範囲内で入力して下さい。"

    '#####　商品変更　############################################################################

    Public Const EXC_MSG_DAITYO_CHANGEITEM_001 As String = "同じ商品に変更する事はできません。"

    '#####　配達者変更　############################################################################

    Public Const EXC_MSG_DAITYO_CHANGESTAFF_001 As String = "同じ増本担当者に変更する事はできません。"

    '#####　登録　############################################################################

    'OK / Cancel
    Public Const MSG_ENTRY_ASK As String = "登録してよろしいですか？"

    'OK only
    Public Const MSG_ENTRY_FINISH As String = "登録が完了しました。"

    '##### エラー発生 ###########################
    Public Const EXC_MSG_ENTRY_ERROR As String = "登録処理　エラーが発生しました。"

    '##### 削除エラー ###########################
    Public Const EXC_MSG_DELETE_ERROR As String = "削除処理　エラーが発生しました。"

    'サポートマスターメンテ
    '配達・商品コード重複時のエラー処理
    Public Const INFO_MSG_SUPPORT_DELI_CD_ERR As String = "この配達コードは既に登録済です。"   '# サポートマスターメンテ#
    ''' <summary>
    ''' Duplicate-code message for items in support master maintenance, paired with
    ''' INFO_MSG_SUPPORT_DELI_CD_ERR for delivery codes.
    ''' </summary>
    Public Const INFO_MSG_SUPPORT_SYO_CD_ERR As String = "この商品コードは既に登録済です。"   '# サポートマスターメンテ#

    '帳票系エラー
    Public Const EXC_MSG_M_REPORT_ERROR As String = "エラーが発生しました。"   '# サポートマスターメンテ#

    ''' <summary>
    ''' A search that found no matching customer code.
    ''' </summary>
    Public Const EXC_MSG_ID_NOTFOUND As String = "該当する顧客コードはありませんでした。"

    'サポートマスターメンテ
    Public Const EXC_MSG_SUPPORT_SEL_ERROR As String = "処理番号を入力してください。"   '# サポートマスターメンテ#
    ''' <summary>
    ''' Distinct from EXC_MSG_SUPPORT_SEL_ERROR: that one is for an empty processing number, this
    ''' one for a number that matches no process.
    ''' </summary>
    Public Const EXC_MSG_SUPPORT_SEL_ERROR2 As String = "該当する処理がありません。" & vbCrLf & "正しい番号を入力してください。"
    ''' <summary>
    ''' Selection and existence checks in support maintenance, split between delivery course and
    ''' item.
    ''' </summary>
    Public Const EXC_MSG_SUPPORT_DELI_ERR As String = "配達コースを選択してください。"   '# サポートマスターメンテ#
    Public Const EXC_MSG_SUPPORT_SYO_ERR As String = "商品を選択してください。"   '# サポートマスターメンテ#
    Public Const EXC_MSG_SUPPORT_DELI_CD_NOT As String = "この配達コードは存在しません。"   '# サポートマスターメンテ#
    Public Const EXC_MSG_SUPPORT_SYO_CD_NOT As String = "この商品コードは存在しません。"

    'サポートマスターメンテ
    Public Const EXC_MSG_SUPPORT_YEAR_ERR As String = """年""の入力が間違っています。"   '# サポートマスターメンテ#
    ''' <summary>
    ''' The doubled quotes are VB's escape for one quote character, so the box shows the year
    ''' character wrapped in quotation marks; month and day follow the same pattern.
    ''' </summary>
    Public Const EXC_MSG_SUPPORT_MONTH_ERR As String = """月""の入力が間違っています。"   '# サポートマスターメンテ#
    Public Const EXC_MSG_SUPPORT_DAY_ERR As String = """日""の入力が間違っています。"   '# サポートマスターメンテ#
    Public Const EXC_MSG_SUPPORT_YMD_ERR As String = "年月日を確認してください。"   '# サポートマスターメンテ#

    ''' <summary>
    ''' A general date error, separate from the support-maintenance wording of
    ''' EXC_MSG_SUPPORT_YMD_ERR.
    ''' </summary>
    Public Const EXC_MSG_SUPPORT_YMD_ERROR As String = "年月日が間違っています。"

    'ユーザーシステムログ
    Public Const INFO_MSG_SYSLOG_CSV As String = "現在表示されている内容を" & vbCrLf & "CSVに変換します。"
    ''' <summary>
    ''' For the user system log: one message confirms converting the displayed rows to CSV, the
    ''' other reports that no log data was found.
    ''' </summary>
    Public Const INFO_MSG_SYSLOG_ERR As String = "ログデータが見つかりませんでした。"

    ''' <summary>
    ''' Refuses CSV output while no data is displayed.
    ''' </summary>
    Public Const EXC_MSG_SYSLOG_CSV_CHECK As String = "出力用データが表示されていません。"

    '配達実績より移植
    Public Const INFO_MSG_SELECT_PLURAL_ITEM_ZERO As String = "商品を選択してください。"

    '解約処理について。
    Public Const EXC_MSG_DAITYO_KAIYAKU_001 As String = "解約日付が入力されていません。"
    ''' <summary>
    ''' Cancellation date rules: required, must be a date, and must fall on or after the transaction
    ''' start date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_KAIYAKU_002 As String = "解約日付は日付を入力してください。"
    Public Const EXC_MSG_DAITYO_KAIYAKU_003 As String = "解約日付は取引開始日以降の日付を入力してください。"
    ''' <summary>
    ''' Nothing may be registered later than the cancellation date.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_KAIYAKU_004 As String = "解約日よりも後には登録できません。"
    ''' <summary>
    ''' The re-contract target must be given as a year and month only.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_KAIYAKU_005 As String = "再契約目標は年月で入力してください。"

    '同一顧客コードが存在した場合に新しいコードの取得を確認する。
    Public Const INFO_MSG_DAITYO_CLIENTCD_001 As String = "指定された顧客コードは既に使われています。" & vbCrLf & _
                                                            "直近の未使用コードを取得しますか？"
    Public Const INFO_MSG_DAITYO_CLIENTCD_002 As String = """000000""のコードは登録できません。"    '営業所Ver.追加

    ''' <summary>
    ''' Plain statement form of INFO_MSG_DAITYO_CLIENTCD_001, without the offer to fetch the nearest
    ''' unused code.
    ''' </summary>
    Public Const EXC_MSG_DAITYO_CLIENTCD_001 As String = "指定された顧客コードは既に使われています。"


#Region "配達順変更のメッセージ"
    '配達順変更のメッセージ

    '日付未入力
    Public Const EXC_MSG_CHANGE_DELI_001 As String = "日付を入力して下さい。"

    '変更を破棄せず処理を終了する場合
    Public Const EXC_MSG_CHANGE_DELI_002 As String = "現在の内容は登録されていません。保存してから終了しますか？" & vbCrLf & _
                                                         "　はい　　　：データを保存して終了" & vbCrLf & _
                                                         "　いいえ　　：データを破棄して終了" & vbCrLf & _
                                                         "　キャンセル：終了処理のキャンセル"

    '配達順の更新
    Public Const INFO_MSG_CHANGE_DELI_001 As String = "現在の内容で配達順を更新します。" & vbCrLf & _
                                                        "よろしいですか？"
    ''' <summary>
    ''' Same text as INFO_MSG_DAITYO_002.
    ''' </summary>
    Public Const INFO_MSG_CHANGE_DELI_002 As String = "保存しました。"

    '編集中に保存せず作業中に破棄した場合
    Public Const INFO_MSG_CHANGE_DELI_003 As String = "現在の編集を取り消します。" & vbCrLf & _
                                                        "よろしいですか？"

    ''' <summary>
    ''' The chosen course has no customers registered.
    ''' </summary>
    Public Const INFO_MSG_CHANGE_DELI_004 As String = "指定のコースに顧客は登録されていませんでした。"

    ''' <summary>
    ''' Warns that switching course clears customer rows that could not be changed.
    ''' </summary>
    Public Const INFO_MSG_CHANGE_DELI_005 As String = "コースを変更すると、変更出来なかった顧客情報がクリアされます。" & vbCrLf & _
                                                        "よろしいですか？"
#End Region


#Region "復旧モジュールで用いるエラーメッセージ"
    'データベースの復旧を開始します。
    Public Const INFO_MSG_RESTORE_001 As String = "データベースの復旧を開始します。" & vbCrLf & _
                                                  "右上の×を押して全ての画面を閉じてください。"

    '月次バックアップファイルが選択されました。
    Public Const INFO_MSG_RESTORE_002 As String = "月次バックアップファイルが選択されました。" & vbCrLf & _
                                                  "締日更新前のデータに戻ります。"

    '復旧に失敗しました。
    Public Const INFO_MSG_RESTORE_003 As String = "データベースの復旧に失敗しました。" & vbCrLf & _
                                                  "画面を終了してアプリケーションを再起動してください。"

    '復旧に成功しました。
    Public Const INFO_MSG_RESTORE_004 As String = "データベースの復旧に成功しました。" & vbCrLf & _
                                                  "画面を終了してアプリケーションを再起動してください。"

    '店舗情報取得に失敗している場合
    Public Const INFO_MSG_RESTORE_005 As String = "店舗情報の取得に失敗しました。"

    '月次バックアップファイル取得に失敗している場合
    Public Const INFO_MSG_RESTORE_006 As String = "月次バックアップファイルの取得に失敗しました。"

    '日次バックアップファイル取得に失敗している場合
    Public Const INFO_MSG_RESTORE_007 As String = "日次バックアップファイルの取得に失敗しました。"

    'バックアップファイルがOKで選択されてされていない場合
    Public Const INFO_MSG_RESTORE_008 As String = "バックアップファイルが指定されていません。"

    '選択された月次バックアップで上書きします。( 店舗ID + 月次 )
    Public Const INFO_MSG_RESTORE_009 As String = "の月次バックアップファイルでデータベースを復旧します。" & vbCrLf & _
                                                    "よろしいですか?"
    '選択された日次バックアップで上書きします。( 店舗ID + 日付 )
    Public Const INFO_MSG_RESTORE_010 As String = "のバックアップデータでデータベースを復旧します。" & vbCrLf & _
                                                    "よろしいですか?"

    '既に復旧処理を実行している場合
    Public Const INFO_MSG_RESTORE_011 As String = "復旧処理を実行しています。" & vbCrLf & _
                                                    "選択された操作は実行できません。"
    '既に復旧処理を実行されている場合
    Public Const INFO_MSG_RESTORE_012 As String = "復旧処理中のデータベースへの操作は絶対にしないでください。"

    '致命的なエラーメッセージ
    Public Const INFO_MSG_RESTORE_013 As String = "致命的なエラーが発生しました。" & vbCrLf & _
                                                  "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。"

    ''' <summary>
    ''' Reports that the feature cannot be used with the current settings.
    ''' </summary>
    Public Const INFO_MSG_RESTORE_016 As String = "現在の設定でこの機能は操作できません。"


    '印刷履歴の更新実行時で子機などの操作などが全部終わるまで処理を行わなかない。
    '確認の後、処理を継続する。
    Public Const INFO_MSG_RESTORE_017 As String = "全ての子機での操作の終了を確認してOKを選択してください。" & vbCrLf & _
                                                  "すぐに処理を開始します。"

    'エラーで無い場合の締日更新実行がキャンセル発生
    Public Const INFO_MSG_RESTORE_018 As String = "更新作業をキャンセルします。" & vbCrLf & _
                                                  "キャンセル中は子機を含むその他の操作はできません。" & vbCrLf & _
                                                  "操作の終了を確認してOKを押してください。"

    'キャンセルの旨のメッセージ
    Public Const INFO_MSG_RESTORE_019 As String = "キャンセルされました。" & vbCrLf & _
                                                  "画面を終了してアプリケーションを再起動してください。"

    '復旧処理中にエラーが発生した場合
    Public Const INFO_MSG_RESTORE_020 As String = "復旧処理中のエラーです。" & vbCrLf & _
                                                  "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。"

    '復旧中のエラー(締日更新中にエラーが起こった際の復帰処理中に起こったエラー）
    Public Const INFO_MSG_RESTORE_021 As String = "エラーが発生しました。直前のデータに戻します。" & vbCrLf & _
                                                  "子機を含むその他の操作はできませんので" & vbCrLf & _
                                                  "全ての操作の終了を確認してからOKを押してください。"


    '締日更新処理後に復旧処理が実行されたことを通知するメッセージ
    Public Const INFO_MSG_RESTORE_022 As String = "データの復旧が完了しました。" & vbCrLf & _
                                                  "画面を終了してアプリケーションを再起動してください。"

    '復旧処理を開始する際のエラー
    Public Const INFO_MSG_RESTORE_023 As String = "バックアップファイルの取得に失敗しました。"

    '20100224 Start
    '復旧処理中、締日更新を行おうとすると、復旧処理の唯一の条件で使用していた該当月日次ファイルを削除するという
    '操作が行われ、仮にそのデータを復旧途中に渡した場合、データベース自体が破損してしまう可能性がある為、
    '復旧成功後ユーザーの操作で締日更新処理が行われてる段階で原則、同時期のバックアップファイルは削除される汚に設定されています。
    '汚された月次バックアップファイルを復旧処理を隠行された場合、3月次以降の支店の古いファイルが発見され("yyyymm02~04"のフォーマットのもの）
    '締日更新処理が行われると、ユーザーにのそのファイルの削除の確認されるが、原則そのデータは復旧に不要な為、混乱を防ぐ為に以下の
    '引継ぎ事項に従います。
    Public Const INFO_MSG_RESTORE_024 As String = "同月次のバックアップデータが既に存在します。" & vbCrLf & _
                                                  "ＯＫ　　　 ：該当月の月次・日次バックアップデータを全て破棄し処理を続行します。" & vbCrLf & _
                                                  "　　　　　　 破棄されたデータは元には戻せません。" & vbCrLf & _
                                                  "キャンセル：処理を終了します。"
    '20100224 End

#End Region

    ''' <summary>
    ''' Shop-switching messages; this one is for when no shop is selected.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_101 = "店舗が選択されていません。"
    ''' <summary>
    ''' Switching shop discards all data being newly registered, so this is asked before the switch.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_102 = "店舗が変更されました。新規登録中のデータは全て破棄されます。店舗の変更を実行しますか?"
    Public Const EXC_MSG_MLTIBASED_103 = "店舗が変更されました。変更が可能かチェックを行います。チェックを実行しますか?"
    ''' <summary>
    ''' Result of the shop-change check when the customer cannot be moved; _105 is the result when
    ''' it can.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_104 = "該当顧客では店舗の変更はできません。"
    Public Const EXC_MSG_MLTIBASED_105 = "該当顧客での店舗の変更は可能です。続行しますか?"
    ''' <summary>
    ''' Bulk update runs over all registered shops and warns that more shops means a longer run.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_106 = "一括更新が選択されています。" & vbCrLf & _
                                                "登録されている全ての店舗の更新を実行します。" & vbCrLf & _
                                                "よろしいですか?" & vbCrLf & _
                                                "（登録されている店舗数によって時間がかかる場合があります）"
    ''' <summary>
    ''' Begins with a space and "の", so a shop name is expected in front to complete the sentence.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_107 = " の更新を実行します。" & vbCrLf & _
                                                "よろしいですか?"

    ''' <summary>
    ''' Same start as _101, adding a hint to pick a shop or tick bulk update, the option _106
    ''' describes.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_108 = "店舗が選択されていません。" & vbCrLf & _
                                               "店舗を選択するか一括更新のチェックを選択してください。"

    Public Const EXC_MSG_MLTIBASED_109 = "店舗が存在しません"

    ''' <summary>
    ''' Head-office data cannot be deleted.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_110 = "本店データの為、削除することはできません。"
    ''' <summary>
    ''' Deleting a shop removes every master record that belongs to it, so the confirmation spells
    ''' that out.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_111 = "店舗情報の削除を行います。" & vbCrLf & _
                                        "該当店舗に所属する全てのマスタ情報は削除されます。" & vbCrLf & _
                                        "削除を実行しますか?"

    '管理年月の取得に失敗している場合
    Public Const EXC_MSG_MLTIBASED_112 = "管理年月の取得に失敗しました。"

    ''' <summary>
    ''' Month-end closing is refused for a shop that has no customers.
    ''' </summary>
    Public Const EXC_MSG_MLTIBASED_113 = "選択された店舗には顧客が存在しないため締日更新は行えません。"

    '店舗IDの取得に失敗している場合
    Public Const EXC_MSG_MLTIBASED_99999 = "（テスト用）店舗IDの取得に失敗しました。処理を終了します。"

    ''' <summary>
    ''' Opening is blocked while a new record is still unsaved.
    ''' </summary>
    Public Const INFO_MSG_DAITYO_POINT_001 As String = "新規登録中は開くことが出来ません。" & vbCrLf & _
                                                       "登録を行ってから選択してください。"

    ''' <summary>
    ''' The question is "cancel the processing?", so confirming it stops the work and declining lets
    ''' the long run continue.
    ''' </summary>
    Public Const INFO_MSG_SEARCH_LIMIT_COUNT As String = "選択件数が多い為、このまま継続すると処理に時間がかかる事があります。" & vbCrLf & _
                                                          "処理をキャンセルしますか？"
    'SP事由 START
    Public Const MSG_OPTION_NO_TABLE As String = "システムのオプション設定管理用テーブルが存在しません。" & vbCrLf & _
                                                "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                                 "（株）サンプルシステムまでご連絡下さい。" & vbCrLf & _
                                                 "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                                 "　(日曜、祝日、年末年始は除きます)"
    ''' <summary>
    ''' Like MSG_OPTION_NO_TABLE, but for a table that exists with no settings row; both end with
    ''' the same contact block as MSG_OPTION_SAKURA_CONTACT.
    ''' </summary>
    Public Const MSG_OPTION_NO_RECORD As String = "システムのオプション設定が行われていません。" & vbCrLf & _
                                                "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                                 "（株）サンプルシステムまでご連絡下さい。" & vbCrLf & _
                                                 "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                                 "　(日曜、祝日、年末年始は除きます)"

    ''' <summary>
    ''' The contact block on its own.
    ''' </summary>
    Public Const MSG_OPTION_SAKURA_CONTACT As String = "（株）サンプルシステムまでご連絡下さい。" & vbCrLf & _
                                                 "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                                 "　(日曜、祝日、年末年始は除きます)"

    ''' <summary>
    ''' Cancel is refused until the option settings have been saved.
    ''' </summary>
    Public Const MSG_OPTION_NO_CANCEL As String = "システムのオプション設定が保存されていないので、" & vbCrLf & _
                                                "キャンセル出来ません。" & vbCrLf & _
                                                "登録を行って下さい。"
    'SP事由 END


    ''' <summary>OK/キャンセルメッセージを表示(Information)</summary>
    Public Function GS_OkCancelInfoMSG(ByVal strMsg As String) As MsgBoxResult
        ' OkCancel (1) Or Information (64) gives 65: an OK/Cancel box with the information icon,
        ' returning OK or Cancel.
        Return MsgBox(strMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, TITLE_INFO)
    End Function

    ''' <summary>OKメッセージを表示(Information)</summary>
    Public Function GS_OkOnlyInfoMSG(ByVal strMsg As String) As MsgBoxResult
        ' Information (64) with no button flag means OK only, so OK is the only button result.
        Return MsgBox(strMsg, MsgBoxStyle.Information, TITLE_INFO)
    End Function

    ''' <summary>はい/いいえ/キャンセル表示(Information)</summary>
    Public Function GS_YesNoCancelInfoMSG(ByVal strMsg As String) As MsgBoxResult
        ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the YesNoCancel value, so the box shows
        ' Yes, No and Cancel and returns one of those; with Information the style is 67.
        Return MsgBox(strMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information, TITLE_INFO)
    End Function

    ''' <summary>OKキャンセルメッセージを表示(Exclamation)</summary>
    Public Function GS_OkCancelExclamationMSG(ByVal strMsg As String) As MsgBoxResult
        ' Critical (16) Or Question (32) gives 48, the Exclamation icon value, so with OkCancel
        ' (1) the style is 49: an OK/Cancel box with the exclamation icon.
        Return MsgBox(strMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, TITLE_INFO)
    End Function

    ''' <summary>OKメッセージ(Exclamation)</summary>
    Public Function GS_OkOnlyExclamationMSG(ByVal strMsg As String) As MsgBoxResult
        ' Exclamation (48) with no button flag gives an OK-only box.
        Return MsgBox(strMsg, MsgBoxStyle.Exclamation, TITLE_INFO)
    End Function

    ''' <summary>OKキャンセルメッセージを表示(Critical)</summary>
    Public Function GS_OkCancelCriticalMSG(ByVal strMsg As String) As MsgBoxResult
        ' OkCancel (1) Or Critical (16) gives 17: OK/Cancel with the stop icon.
        Return MsgBox(strMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, TITLE_INFO)
    End Function

    ''' <summary>OKメッセージ(Critical)</summary>
    Public Function GS_OkOnlyCriticalMSG(ByVal strMsg As String) As MsgBoxResult
        ' Critical (16) alone gives an OK-only box with the stop icon.
        Return MsgBox(strMsg, MsgBoxStyle.Critical, TITLE_INFO)
    End Function


End Module
