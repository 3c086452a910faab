' Modal WPF dialog that shows the 年度 value stored in SF001 for the processing month, lets the user
' confirm or change it, and then saves it. The constructor stores the connection, company code and
' month in shared properties and loads the SF001 row for the company named in SF000 into dtbSF001.
' InitialMainData then binds a fresh ClsSetNewYmMainNencho to the form, and SetDefault seeds its
' SyoriY from that row. The OK and Recreate buttons both run CheckInput, a Yes/No prompt and then
' UpdateMainData inside one transaction, and set DialogResult from the result. Recreate first sets
' f_intKbn to 1 so that history records are deleted and rebuilt, and after a normal save the
' caller can read p_intSyoriYm.
Imports System.ComponentModel
Imports System.Windows
Imports COMLIBRARY
Imports CKRBASELIBRARY
Imports CKYBASELIBRARY
Imports System.Data
Imports System.Data.SqlClient

Public Class CkySetNewNendo
    ''' <summary>
    ''' Return codes used by the methods here: 0 is normal, 1 is no data or a failed input check,
    ''' and -1 is an error.
    ''' </summary>
    Private Const KYS_RTN_NORMAL As Integer = 0
    Private Const KYS_RTN_NODATA As Integer = 1
    Private Const KYS_RTN_ERROR As Integer = -1

    ''' <summary>
    ''' 内容を変更したらTrue
    ''' </summary>
    Private Property IsEdited As Boolean = False

    ''' <summary>
    ''' 前月給与計算月が入力月と異なる場合エラーメッセージ
    ''' </summary>
    Public Const KYS_MSG_ZENKYUTUKIINVALID As String = "入力された前月給与計算月が不正です。"

    ''' <summary>
    ''' These are Shared, so every instance of the dialog sees the same values, and each constructor
    ''' call overwrites them.
    ''' </summary>
    Friend Shared Property f_intCompCode As Integer '会社コード　
    Friend Shared Property f_intSyoriTuki As Integer '処理月　
    ''' <summary>
    ''' Processing mode: 0 saves normally, and 1 (set by BtnRecreate_Click) makes UpdateMainData
    ''' delete the history records first. The constructor resets it to 0, so a previous Recreate
    ''' does not carry over to a new dialog.
    ''' </summary>
    Friend Shared Property f_intKbn As Integer
    ''' <summary>
    ''' When this is 1 (the constructor default), the SF001 update also writes 現在処理月; any other
    ''' value updates only the month's 年度 and 空き columns.
    ''' </summary>
    Friend Shared Property f_intNenchoKbn As Integer

    Public Property p_intSyoriTuki As Integer
    ''' <summary>
    ''' Set to SyoriY by UpdateMainData just before the commit; it is left unset when the history
    ''' record already exists or an error occurs.
    ''' </summary>
    Public Property p_intSyoriYm As Integer
    ''' <summary>
    ''' 共通接続
    ''' </summary>
    Friend Shared f_clsConCom As DataConnection
    ''' <summary>
    ''' 給与接続
    ''' </summary>
    Friend Shared f_clsConKyu As DataConnection
    Private CKRObj As New CKRBASELIBRARY.CkrInit
    Private m_clsMain As ClsSetNewYmMainNencho
    ''' <summary>
    ''' 0 means the month has no value yet, so UpdateMainData creates a history record; 1 means
    ''' SF001 is updated directly. SetDataBinding sets it, SetDefault overwrites it, and Recreate
    ''' forces it to 0.
    ''' </summary>
    Private intNewKbn As Integer
    ''' <summary>
    ''' SF001 rows for the company in SF000 row ID 1, loaded once by Get_SF001 and read by
    ''' SetDefault and UpdateMainData.
    ''' </summary>
    Private dtbSF001 As System.Data.DataTable
    ''' <summary>
    ''' Passed to DelRireki on Recreate; SetDefault always sets it to 3.
    ''' </summary>
    Private intShoKyuKbn As Integer
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="clsConKyu"></param>
    ''' <param name="intCompCode"></param>
    ''' <param name="intSyoriTuki"></param>
    Public Sub New(ByRef clsConKyu As DataConnection, intCompCode As Integer, intSyoriTuki As Integer, Optional NenchoKbn As Integer = 1)

        InitializeComponent()

        '共通接続子を作成
        f_clsConCom = New DataConnection(CKRConnectionInfo.ConnectionStringCom)

        '給与接続子を代入
        f_clsConKyu = clsConKyu

        '会社コードを代入
        f_intCompCode = intCompCode

        '処理月を代入
        f_intSyoriTuki = intSyoriTuki
        f_intKbn = 0

        f_intNenchoKbn = NenchoKbn

        '初期値を取得
        If Get_SF001() <> KYS_RTN_NORMAL Then
            CKRBASELIBRARY.CkrMessage.ShowInfomation("初期値の取得に失敗しました。" & Environment.NewLine & "プログラムを終了します。")
            '閉じる
            Me.Close()
            Exit Sub
        End If
        '初期値を表示
        InitialMainData()

    End Sub

    Private Sub ckrDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick

        ' A failed check or a No answer leaves the dialog open, and setting DialogResult closes
        ' the modal window. An exception is only shown, and the dialog stays open.
        Try
            '終了
            If CheckInput() <> KYS_RTN_NORMAL Then
                Exit Sub
            End If

            '確認メッセージ表示
            If CkrMessage.IsShowMessageYesNo($"入力された内容を登録します。よろしいですか？", False) = False Then
                Exit Sub
            End If

            '対処処理
            ' An error result closes the dialog as cancelled, so the caller does not read the
            ' values as saved.
            If UpdateMainData() <> KYS_RTN_NORMAL Then
                DialogResult = False
                Exit Sub
            End If
            'OKを返して閉じる
            DialogResult = True

            Exit Sub

        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub
    Private Sub ckrDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            'キャンセルを返して閉じる
            DialogResult = False

            Exit Sub

        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub


    Private Sub BtnRecreate_Click(sender As Object, e As RoutedEventArgs) Handles btnRecreate.Click
        Try
            '終了
            If CheckInput() <> KYS_RTN_NORMAL Then
                Exit Sub
            End If

            '確認メッセージ表示
            If CkrMessage.IsShowMessageYesNo($"初期化されたデータは復元できません！ {vbCrLf}{vbCrLf} 本当に再作成してもよろしいですか？ ", False) = False Then
                Exit Sub
            End If
            '処理区分代入（履歴レコードを削除して再作成）
            f_intKbn = 1
            '対処処理
            If UpdateMainData() <> KYS_RTN_NORMAL Then
                DialogResult = False
                Exit Sub
            End If
            'OKを返して閉じる
            DialogResult = True

            Exit Sub

        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub

    Private Sub DataMain_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            '修正あり　
            IsEdited = True
            Exit Sub

        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    '========================================================================================
    ' 　機能：デフォルト値設定
    '　引数：Non
    ' 戻値：なし
    '　機能：正常終了 = True、異常終了 = False
    '========================================================================================
    Public Function SetDefault() As Boolean

        '処理月を表示
        xtxtSyoriMon.Value = $"{f_intSyoriTuki}"
        '再作成対象区分代入　2012年10月10日
        '0:すべて、1:新規個人、2:追加個人(新規入社)、3: 追加カード　
        intShoKyuKbn = 3
        '新規・変更区分
        '0:新規　1:変更
        intNewKbn = 0
        ' The column name is built from the processing month, so month 4 reads 年度4. With several
        ' rows the last row decides, and a zero value gives intNewKbn 0.
        Dim strTuki As String
        Dim intLtmNew As Integer
        For Each dtr As DataRow In dtbSF001.Rows
            strTuki = $"年度{f_intSyoriTuki}"
            '現在処理年月があればフラグ変更あり　
            If CkrFunc.CnvCInt(dtr(strTuki), 0) <> 0 Then
                intNewKbn = 1
            Else
                intNewKbn = 0
            End If
        Next
        'changed 2012/10/11
        If intNewKbn = 0 Then
            intLtmNew = 0
        Else
            For Each dtr As DataRow In dtbSF001.Rows
                '処理月をキー処理月フィールドに代入する
                strTuki = $"年度{f_intSyoriTuki}"
                intLtmNew = CkrFunc.CnvCInt(dtr(strTuki), 0)
            Next
        End If
        m_clsMain.SyoriY = intLtmNew

        ' Always returns True.
        Return True
    End Function

    ''' <summary>
    ''' メインデータの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitialMainData()
        'まず、データを消しましょう
        Me.DataContext = Nothing

        If m_clsMain IsNot Nothing Then
            RemoveHandler m_clsMain.PropertyChanged, AddressOf DataMain_PropertyChanged
        End If

        m_clsMain = New ClsSetNewYmMainNencho

        Me.DataContext = m_clsMain

        'データバインディング設定
        SetDataBinding()

        '初期値を表示
        If SetDefault() = False Then
            '閉じる
            Me.Close()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' データバインディングする
    ''' </summary>
    ''' <returns>既存：0、新規：1、エラー：-1</returns>
    ''' <remarks></remarks>
    Public Function SetDataBinding() As Integer

        Dim intRtn As Integer
        Dim strSQL As String

        Try

            ' Reads only the processing month's 年度 column for f_intCompCode; for example, month 4
            ' selects 年度4 AS 年度.
            strSQL = _
                $"SELECT SF001.年度{f_intSyoriTuki} AS 年度
                       FROM SF001 
                       WHERE SF001.会社コード={f_intCompCode} "

            Dim objTable As DataTable = f_clsConKyu.GetDataTable(strSQL)

            ' With no row the method returns -1 before attaching the PropertyChanged handler, so
            ' the instance from InitialMainData stays bound without that handler.
            If objTable.Rows.Count = 0 Then
                Return KYS_RTN_ERROR
            Else
                ' Each row replaces m_clsMain, so the last row wins. A zero 年度 returns 1 (no data)
                ' and sets intNewKbn to 0.
                For Each objDatarow As DataRow In objTable.Rows
                    If CkrFunc.CnvCInt(objDatarow("年度"), 0) = 0 Then
                        intNewKbn = 0
                        intRtn = KYS_RTN_NODATA
                    Else
                        intNewKbn = 1
                        intRtn = KYS_RTN_NORMAL
                    End If
                    m_clsMain = New ClsSetNewYmMainNencho(objDatarow)

                Next
            End If
            '作成したデータを入れる。
            Me.DataContext = m_clsMain
            'プロパティーが変わったら、編集したとマークするコードを書く
            AddHandler m_clsMain.PropertyChanged, AddressOf DataMain_PropertyChanged
            '編集したマークをクリアする
            IsEdited = False

        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            Return KYS_RTN_ERROR
        End Try

        Return intRtn

    End Function

    ''' <summary>
    ''' [SF012]レコードの更新，[SF009]の履歴レコード更新
    ''' </summary>
    ''' <returns>正常：0、エラー：-1</returns>
    ''' <remarks></remarks>
    Public Function UpdateMainData() As Integer

        Dim intRtn As Integer
        Dim strUpd As String
        Dim intTuki As Integer
        Dim intCnt As Integer
        Dim strTuki As String
        Try

            ' Everything up to CommitTransaction runs in one transaction. Each error path rolls
            ' back before returning, and the Finally block always closes the connection.
            Call f_clsConKyu.Open()
            Call f_clsConKyu.BeginTransaction()

            '処理区分 = 1 の場合は、履歴レコードを削除してから再作成を行う（　再作成対象区分（0:すべて）で更新 ）
            If f_intKbn = 1 Then
                intRtn = CKYBASELIBRARY.KysDb.DelRireki(f_clsConKyu, 1, intShoKyuKbn, f_intCompCode, f_intSyoriTuki)
                If intRtn = KYS_RTN_ERROR Then
                    Call f_clsConKyu.RollbackTransaction()
                    Return KYS_RTN_ERROR
                End If
                intNewKbn = 0
            End If


            '2012-01-07 追加
            '12月の場合　変更のため、[処理月]フィールドの値は13以上が無い場合、最新処理月になります。
            For Each dtr As DataRow In dtbSF001.Rows

                '処理月をキー処理月フィールドに代入する
                'changed 2012/10/11
                If f_intSyoriTuki = 20 Then
                    intCnt = 13
                    Do
                        strTuki = $"年月{intCnt}"
                        If CkrFunc.CnvCInt(dtr(strTuki), 0) <> 0 Then
                            intTuki = intCnt
                            Exit Do
                        End If
                        intCnt -= 1
                    Loop Until intCnt < 0
                End If

            Next
            '新規データの場合、履歴レコード作成（SF009）
            If intNewKbn = 0 Then
                'SF009　履歴レコードを作成する。
                'add 2011/11/11
                intRtn = CKYBASELIBRARY.KysDb.SetRireki2(f_clsConKyu, f_intCompCode, f_intSyoriTuki, m_clsMain.SyoriY, 0, 0, 0, intTuki)
                If intRtn = KYS_RTN_ERROR Then
                    Call f_clsConKyu.RollbackTransaction()
                    Return KYS_RTN_ERROR
                ElseIf intRtn = 2 Then
                    '既に作成済み
                    'edit 2014/1/18
                    CKRBASELIBRARY.CkrMessage.ShowInfomation("指定された月の履歴レコードは既に作成されています。")
                    Call f_clsConKyu.RollbackTransaction()
                    Return KYS_RTN_NORMAL
                End If
            Else
                '更新
                'SF012　履歴メインレコードを作成する。
                If f_intNenchoKbn = 1 Then 'add 2018-12-17
                    strUpd = $"UPDATE SF001 SET 現在処理月 = {f_intSyoriTuki}, 年度{f_intSyoriTuki} = {m_clsMain.SyoriY}, 空き{f_intSyoriTuki} = 0 WHERE 会社コード={f_intCompCode} "
                Else
                    strUpd = $"UPDATE SF001 SET 年度{f_intSyoriTuki} = {m_clsMain.SyoriY}, 空き{f_intSyoriTuki} = 0 WHERE 会社コード={f_intCompCode} "
                End If
                f_clsConKyu.ExecuteNonQuery(strUpd)
            End If

            p_intSyoriYm = m_clsMain.SyoriY

            Call f_clsConKyu.CommitTransaction()
            ' This runs after the commit, so a -1 here reports an error even though the changes
            ' are already saved.
            intRtn = CKYBASELIBRARY.KysDb.GetShoriTsuki(f_clsConKyu, f_intCompCode)
            If intRtn = KYS_RTN_ERROR Then
                Return KYS_RTN_ERROR
            End If

        Catch ex As Exception

            f_clsConKyu.RollbackTransaction()
            CkrMessage.ShowErrorMessage(ex, "")
            Return KYS_RTN_ERROR
        Finally
            Call f_clsConKyu.Close()
        End Try
        Return KYS_RTN_NORMAL
    End Function

    ''' <summary>
    ''' 入力チェック
    ''' </summary>
    ''' <returns>OK:0 / NG:1</returns>
    ''' <remarks></remarks>
    Public Function CheckInput() As Integer
        '処理月の未入力チェック
        If m_clsMain.SyoriY = 0 Then
            CkrMessage.ShowInfomation("処理年月が未入力です。")
            xtxtSyoriYm.Focus()
            Return KYS_RTN_NODATA
        End If

        Return KYS_RTN_NORMAL

    End Function

    ''' <summary>
    ''' [SF001]レコードを取得するメソッド
    ''' </summary>
    ''' <returns>正常＝０、該当なし＝１、エラー＝ー１</returns>
    ''' <remarks></remarks>
    Public Function Get_SF001() As Integer

        Dim strSQL As String

        ' The company comes from SF000 row ID 1, not from f_intCompCode, so dtbSF001 can differ
        ' from the row SetDataBinding reads when the two codes differ.
        strSQL = $"SELECT * FROM SF001 INNER JOIN SF000 ON SF001.会社コード = SF000.現在処理会社コード " &
                $"WHERE (SF000.ID = 1) "

        Try
            dtbSF001 = f_clsConKyu.GetTableSchema(strSQL, True)
            '該当なし
            If dtbSF001.Rows.Count <= 0 Then
                Return KYS_RTN_NODATA
            End If
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            Return KYS_RTN_ERROR
        End Try
        Return KYS_RTN_NORMAL

    End Function

    ''' <summary>
    ''' 指定日付の一ヶ月後の日付を取得
    ''' </summary>
    ''' <param name="intYmd"> 年月日(数値型)</param>
    ''' <param name="intYmdZ">一ヶ月後の日付(数値型)</param>
    ''' <remarks></remarks>
    Public Sub GetMonthLater(intYmd As Integer, ByRef intYmdZ As Integer)

        Dim strYmd As String
        Dim objTgtDate As DateTime
        Dim objUpdDate As DateTime
        Dim intYY As Integer
        Dim intMM As Integer
        Dim intDD As Integer

        ' Splits a yyyymmdd integer using integer division and Mod; for example, 20240131 gives
        ' 2024, 1 and 31.
        intYY = intYmd \ 10000
        intMM = (intYmd Mod 10000) \ 100
        intDD = intYmd Mod 100
        strYmd = $"{intYY}/{intMM}/{intDD}"
        ' DateTime.Parse uses the current culture and throws on an impossible date, and that
        ' exception is not caught here. AddMonths keeps the day but clamps it to the last day of
        ' the target month, so 20240131 becomes 20240229.
        objTgtDate = DateTime.Parse(strYmd)
        objUpdDate = objTgtDate.AddMonths(1)
        strYmd = objUpdDate.ToString("yyyyMMdd")

        intYmdZ = CkrFunc.CnvCInt(strYmd, 0)

    End Sub

End Class
