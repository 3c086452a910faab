' A WPF dialog that creates, re-creates or deletes the payroll history for one processing period
' (処理月数) of a company. It reads SF001, which has one 年月N and one 支給年月日N column per period, and
' SF010, which has one row per period, through the payroll connection. The constructor stores the
' connections, the company and the period in Shared fields and loads SF001 once. InitialMainData
' then runs SetDataBinding to load the period's saved values into a bound ClsSetNewYmMain, and
' SetDefault to derive defaults by moving the previous period's dates one month later. Periods
' 14-18, 34-38 and 54-58 are handled as bonus periods and all others as monthly ones; this choice
' decides which fields show, what CheckInput checks and which SF010 columns are written. 確定 and
' 再作成 save through UpdateMainData and close the dialog; 削除 runs UpdateMainData2, which moves the
' period back, and the dialog then reloads in place.
Imports System.Windows
Imports System.Windows.Controls
Imports COMLIBRARY
Imports CKRBASELIBRARY
Imports CKRCOMCONTROL
Imports CKYBASELIBRARY


''' <summary>
''' The f_ members are Shared, so every instance sees the connections, company and period that the
''' latest constructor or delete wrote.
''' </summary>
Public Class CkySetNewYm
    ''' <summary>
    ''' CheckInput shows this when a bonus period's previous pay period (ZenTuki) is 0.
    ''' </summary>
    Public Const KYS_MSG_ZENKYUTUKIINVALID As String = "入力された前月給与計算月が不正です。"
    ''' <summary>
    ''' CheckInput shows this when 確定 is used on an existing bonus period whose ZenTuki differs from
    ''' the value read from SF010.
    ''' </summary>
    Public Const KYS_MSG_ZENKYUTUKINOCHG As String = "作成済の前月給与計算月が変更されました。" & vbNewLine & vbNewLine & "変更する場合は『確定』ではなく『再作成』を選択してください。"
    Public Const KYS_MSG_DATADELETE2 As String = "初期化されたデータは復元できません！ " & vbNewLine & vbNewLine & " 本当に削除してもよろしいですか？ "
    ''' <summary>
    ''' These return codes are shared by the getters, CheckInput and both update methods. The KysDb
    ''' calls here can also return 2, meaning the history record already exists, and that case is
    ''' handled on its own.
    ''' </summary>
    Private Const KYS_RTN_NORMAL As Integer = 0
    Private Const KYS_RTN_NODATA As Integer = 1
    Private Const KYS_RTN_ERROR As Integer = -1


    ''' <summary>新規入力フラグ</summary>
    ''' <remarks></remarks>
    Private Property IsEdited As Boolean


    ''' <summary>会社コード</summary>
    ''' <remarks></remarks>
    Friend Shared Property f_intCompCode As Integer
    ''' <summary>処理月数</summary>
    ''' <remarks></remarks>
    Friend Shared Property f_intSyoriTuki As Integer
    ''' <summary>
    ''' Set to 1 once 再作成 is confirmed, which makes UpdateMainData delete the history before
    ''' rebuilding it. It stays 1 afterwards; the constructor sets it to 0.
    ''' </summary>
    Friend Shared Property f_intKbn As Integer


    ''' <summary>処理月数</summary>
    ''' <remarks></remarks>
    Public Property p_intSyoriTuki As Integer
    ''' <summary>処理年月</summary>
    ''' <remarks></remarks>
    Public Property p_intSyoriYm As Integer
    ''' <summary>支給年月日</summary>
    ''' <remarks></remarks>
    Public Property p_intShikyuYmd As Integer
    ''' <summary></summary>
    ''' <remarks>作業日報期間開始</remarks>
    Public Property p_intNipoSYmd As Integer
    ''' <summary></summary>
    ''' <remarks>作業日報期間終了</remarks>
    Public Property p_intNipoEYmd As Integer
    ''' <summary></summary>
    ''' <remarks>前回給与準備月</remarks>
    Public Property p_intZenTuki As Integer
    ''' <summary></summary>
    ''' <remarks>月基準日数</remarks>
    Public Property p_intKijyunDay As Integer


    ''' <summary>
    '''  Ckrクラス　２017/02/06
    ''' </summary>
    ''' <remarks></remarks>
    Dim CKRObj As New CkrInit

    '共通DBコネクション
    Friend Shared f_clsConCom As DataConnection
    '給与DBコネクション
    Friend Shared f_clsConKyu As DataConnection
    'データ
    Dim m_clsMain As ClsSetNewYmMain
    '新規データ区分
    Dim intNewKbn As Integer
    '最終処理年月
    Dim intLastShoriYm As Integer
    ''' <summary>
    ''' Previous period's pay date and work-report span as yyyymmdd integers. SetDefault shifts them
    ''' one month to make the new defaults.
    ''' </summary>
    Dim intLastShikyuYmd As Integer
    Dim intLastNipoSYmd As Integer
    Dim intLastNipoEYmd As Integer
    ''' <summary>
    ''' The SF001 row loaded once by the constructor. SetDefault and UpdateMainData2 scan its 年月N
    ''' columns to find periods that already have a month.
    ''' </summary>
    Dim dtbSF001 As DataTable
    ''' <summary>
    ''' ZenTuki as read from SF010, kept so CheckInput can tell whether the user changed it.
    ''' </summary>
    Dim intZengetuKyuyo As Integer
    ''' <summary>
    ''' 0 until SetDefault runs, then 1 for monthly periods and 2 for bonus periods.
    ''' </summary>
    Dim intShoKyuKbn As Integer
    ''' <summary>
    ''' Base days in whole days. SF010 stores them in hundredths, so Get_SF010 divides by 100.
    ''' </summary>
    Dim intKijyunDay As Decimal
    ''' <summary>
    ''' Closing day from the most recent Get_SF010 call. When it is 31, GetMonthLater snaps results
    ''' to month end.
    ''' </summary>
    Dim intNippouSime As Integer

    ''' <summary>
    ''' 0 for 確定, 1 for 再作成, 2 for 削除. CheckInput lets a changed bonus ZenTuki pass only when this
    ''' is not 0.
    ''' </summary>
    Dim intCallKbn As Integer


#Region " 初期処理 "
    ''' <summary>
    '''  初期処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByRef clsConKyu As DataConnection,
                   ByVal intCompCode As Integer,
                   ByVal intSyoriTuki As Integer)

        '初期化
        InitializeComponent()

        'DBオープン
        f_clsConCom = New DataConnection(CkrConnectionInfo.ConnectionStringCom)
        ' The payroll connection is kept as passed. Each update opens it and closes it in Finally.
        f_clsConKyu = clsConKyu

        '会社コード/処理月数 設定
        f_intCompCode = intCompCode
        f_intSyoriTuki = intSyoriTuki

        f_intKbn = 0


        ' SetDefault scans dtbSF001, so Get_SF001 must run first. On failure the method returns
        ' before InitialMainData, leaving m_clsMain as Nothing.
        If Get_SF001() <> KYS_RTN_NORMAL Then
            CkrMessage.ShowInfomation("初期値の取得に失敗しました。" & Environment.NewLine _
                                       & "プログラムを終了します。")
            Me.Close()
            Exit Sub
        End If

        'データの初期化
        InitialMainData()
    End Sub

#End Region

#Region "前々月確定戻し"
    ''' <summary>
    ''' 前々月確定戻しダイアログの表示
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowZenTukiDialog()
        ' Opens the picker for the previous pay period that bonus tax uses.
        Dim dlgZenTuki As New CkyGetZengetuKazei(f_intCompCode, f_intSyoriTuki)

        If dlgZenTuki.ShowDialog Then
            'データの更新
            m_clsMain.ZenTuki = dlgZenTuki.IsShoriMonth
            ' Turns yyyymm into the first day of that month, e.g. 202403 becomes 20240301, so
            ' convertEra gets a full date.
            m_clsMain.ZenYm = (dlgZenTuki.IsYm * 100) + 1
            xtxtZenTukiYm.Value = CkrFunc.ConvertDate.convertEra(m_clsMain.ZenYm, ENM_GNEGO_CONV.ENM_EraNameAndTheYearOfTheEra, f_clsConCom)
        Else
            '未選択時
        End If
    End Sub
#End Region

#Region " イベント "
    ''' <summary>
    ''' [イベント]確定クリックボタン
    ''' </summary>
    ''' <param name="sender">
    ''' </param>
    ''' <param name="e">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub ckrDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        Try
            ' With 0, CheckInput rejects a changed ZenTuki on an existing bonus period and asks
            ' for 再作成 instead.
            intCallKbn = 0

            '入力チェック
            If CheckInput() <> KYS_RTN_NORMAL Then
                Exit Sub
            End If

            '登録の確認メッセージ
            If Not CkrMessage.IsShowMessageYesNo("入力された内容を登録します。よろしいですか？", False) Then
                Exit Sub
            End If

            'データの更新
            ' An error result closes the dialog as cancelled, so the caller does not read the
            ' values as saved.
            If UpdateMainData() <> KYS_RTN_NORMAL Then
                Me.DialogResult = False
                Exit Sub
            End If

            ' Reached only after UpdateMainData returns normal, so the caller can read the p_
            ' properties.
            Me.DialogResult = True

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' [イベント]キャンセルクリックボタン
    ''' </summary>
    ''' <param name="sender">
    ''' </param>
    ''' <param name="e">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub ckrDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try

            ' Closes without writing anything.
            Me.DialogResult = False
        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

#Region "再作成"
    ''' <summary>
    '''  [イベント]再作成クリックボタン
    ''' </summary>
    ''' <param name="sender">
    ''' </param>
    ''' <param name="e">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub BtnRecreate_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRecreate.Click
        Try
            'データの更新
            intCallKbn = 1

            '入力チェック
            If CheckInput() <> KYS_RTN_NORMAL Then
                Exit Sub
            End If

            '再作成の確認メッセージ
            If Not CkrMessage.IsShowMessageYesNo("初期化されたデータは復元できません！ " & vbNewLine & vbNewLine & " 本当に再作成してもよろしいですか？ ", False) Then
                Exit Sub
            End If

            ' Set only after the input check and the confirmation have passed, so a cancelled 再作成
            ' leaves the normal save path unchanged.
            f_intKbn = 1


            ' With f_intKbn at 1, UpdateMainData deletes this period's history and then rebuilds
            ' it through the new-record branch.
            If UpdateMainData() <> KYS_RTN_NORMAL Then
                Me.DialogResult = False
                Exit Sub
            End If

            Dim CenBase As New CKYBASELIBRARY.NippoShukei

            Me.DialogResult = True


        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub
#End Region

#Region "削除"
    ''' <summary>
    ''' [イベント]削除クリックボタン
    ''' </summary>
    ''' <param name="sender">
    ''' </param>
    ''' <param name="e">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnDelete.Click
        Try

            'データの更新
            intCallKbn = 2

            '入力チェック
            If CheckInput() <> KYS_RTN_NORMAL Then
                Exit Sub
            End If

            '削除の確認メッセージ
            If Not CkrMessage.IsShowMessageYesNo(KYS_MSG_DATADELETE2, False) Then
                Exit Sub
            End If

            ' Deletes this period's history and moves f_intSyoriTuki to the period before it.
            If UpdateMainData2() <> KYS_RTN_NORMAL Then
                Me.DialogResult = False
                Exit Sub
            End If

            ' The dialog stays open and reloads for the period that is now current; e.g. deleting
            ' period 5 shows period 4.
            InitialMainData()

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub
#End Region

#Region "マスタダイアログ"
    ''' <summary>
    ''' [イベント]マスタダイアログボタンクリック
    ''' </summary>
    ''' <param name="sender">
    ''' </param>
    ''' <param name="e">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub xbtnMasterDlg_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' The handler can serve several master buttons; only btnMonth leads to an action.
            Dim btnSender As Button = TryCast(sender, Button)
            If IsNothing(btnSender) Then
                Exit Sub
            End If

            If btnSender.Equals(btnMonth) Then
                ShowZenTukiDialog()
            End If

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub
#End Region

#End Region


#Region " 初期処理 "
    ''' <summary>
    ''' データクラス変更通知イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataMain_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try

            ' Raised by any bound property change on m_clsMain after SetDataBinding attaches the
            ' handler.
            IsEdited = True

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' 初期データの設定
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function SetDefault() As Boolean
        Dim strFld As String
        Dim intZenKlkYm As Integer
        Dim intStartTukisu As Integer
        Dim intKyuyoTuki As Integer
        Dim intRet As Integer


        ' Cleared first, because the bonus or monthly choice below is made fresh on each load.
        intShoKyuKbn = 0

        ' Period 19 is shown as a fixed label instead of its number.
        If f_intSyoriTuki <> 19 Then
            xtxtSyoriMon.Value = String.Format("{0}", f_intSyoriTuki)
        Else
            xtxtSyoriMon.Value = "翌年度"
        End If

        intNewKbn = 0
        ' intNewKbn becomes 1 when SF001 already holds a 年月 for this period. With several rows,
        ' the last row decides.
        For Each dtr As DataRow In dtbSF001.Rows

            strFld = String.Format("年月{0}", f_intSyoriTuki)
            If CnvCInt(dtr.Item(strFld), 0) <> 0 Then
                intNewKbn = 1
            Else
                intNewKbn = 0
            End If

        Next

        ' The branch at the end enables these again for existing records. They stay disabled only
        ' when the flow jumps to LOOP_EXIT.
        If f_intSyoriTuki > 20 Then
            btnRecreate.IsEnabled = False
            btnDelete.IsEnabled = False
        End If


        intLastShoriYm = 0
        ' Periods 14-18, 34-38 and 54-58 are bonus periods (intShoKyuKbn 2). Their previous values
        ' come from what SetDataBinding loaded into m_clsMain, and Get_SF010 reads their own row.
        If (f_intSyoriTuki >= 14 AndAlso f_intSyoriTuki <= 18) _
            OrElse (f_intSyoriTuki >= 34 AndAlso f_intSyoriTuki <= 38) _
            OrElse (f_intSyoriTuki >= 54 AndAlso f_intSyoriTuki <= 58) Then

            intShoKyuKbn = 2
            ' A bonus period takes its previous values from its own loaded row and its own SF010
            ' row.
            intStartTukisu = f_intSyoriTuki
            intLastShoriYm = m_clsMain.SyoriYm
            intLastShikyuYmd = m_clsMain.SikyuYmd

        Else
            intShoKyuKbn = 1


            If f_intSyoriTuki > 1 AndAlso f_intSyoriTuki < 14 Then
                ' Monthly periods 2-13 build on the period just before them.
                intStartTukisu = f_intSyoriTuki - 1
            ElseIf f_intSyoriTuki = 1 Then

                For Each dtr As DataRow In dtbSF001.Rows

                    ' Period 1 searches 33 down to 21 for the latest period with a 年月. For
                    ' example, if 33 and 32 are empty and 31 is set, the start period is 31.
                    intStartTukisu = 33
                    Do
                        strFld = String.Format("年月{0}", intStartTukisu)

                        intKyuyoTuki = CnvCInt(dtr.Item(strFld), 0)

                        If intKyuyoTuki <> 0 Then
                            Exit Do
                        End If

                        intStartTukisu = intStartTukisu - 1
                    Loop While intStartTukisu >= 21

                Next

                ' With no match the loop ends at 20, which is raised to 21.
                If intStartTukisu < 21 Then
                    intStartTukisu = 21
                End If
            ElseIf f_intSyoriTuki = 19 Then

                For Each dtr As DataRow In dtbSF001.Rows

                    ' Period 19 searches 13 down to 1. With no match the start period ends at 0,
                    ' with no clamp.
                    intStartTukisu = 13
                    Do
                        strFld = String.Format("年月{0}", intStartTukisu)

                        intKyuyoTuki = CnvCInt(dtr.Item(strFld), 0)

                        If intKyuyoTuki <> 0 Then
                            Exit Do
                        End If

                        intStartTukisu = intStartTukisu - 1
                    Loop While intStartTukisu >= 1

                Next
            Else

                ' Periods 0 and 20, and monthly periods above 20, get no derived defaults and keep
                ' only what SetDataBinding loaded.
                GoTo LOOP_EXIT
            End If

            For Each dtr As DataRow In dtbSF001.Rows
                strFld = String.Format("年月{0}", intStartTukisu)
                intLastShoriYm = CnvCInt(dtr.Item(strFld), 0)

                strFld = String.Format("支給年月日{0}", intStartTukisu)
                intLastShikyuYmd = CnvCInt(dtr.Item(strFld), 0)
            Next

            ' Without a month in the start period there is nothing to derive from.
            If intLastShoriYm <= 0 Then

                GoTo LOOP_EXIT
            End If
        End If

        intLastNipoSYmd = 0
        intLastNipoEYmd = 0
        intZengetuKyuyo = 0
        intKijyunDay = 0
        If intNewKbn = 0 Then

            If intShoKyuKbn = 1 Then
                ' Steps a yyyymm value forward one month, rolling the year over: 202312 + 89 =
                ' 202401, while 202305 + 1 = 202306.
                If intLastShoriYm Mod 100 = 12 Then
                    intZenKlkYm = intLastShoriYm + 89
                Else
                    intZenKlkYm = intLastShoriYm + 1
                End If
            Else
                ' A new bonus period gets no derived month, so at LOOP_EXIT the processing month
                ' field becomes editable.
                intZenKlkYm = 0
            End If
        Else

            ' An existing record keeps the month already stored in 年月N for this period.
            For Each dtr As DataRow In dtbSF001.Rows

                strFld = String.Format("年月{0}", f_intSyoriTuki)
                intZenKlkYm = CnvCInt(dtr.Item(strFld), 0)
            Next

        End If

        m_clsMain.SyoriYm = intZenKlkYm

        ' A bonus period's pay date is its own, as loaded, so only monthly periods move one.
        If intLastShikyuYmd <> 0 AndAlso intShoKyuKbn = 1 Then

            ' This applies to existing records too and replaces the loaded pay date. It runs
            ' before Get_SF010, so intNippouSime still holds what an earlier Get_SF010 call left,
            ' or 0 on the first load.
            GetMonthLater(intLastShikyuYmd, m_clsMain.SikyuYmd)
        End If

        ' Reads the start period's SF010 row, which for monthly periods is the previous period. It
        ' also sets intNippouSime for the calls below.
        intRet = Get_SF010(intStartTukisu, intLastNipoSYmd, intLastNipoEYmd, intZengetuKyuyo, intKijyunDay)
        If intRet = KYS_RTN_NORMAL Then

            If intLastNipoSYmd <> 0 Then
                ' Moves the previous span forward one month. For example, 20240321 to 20240420
                ' becomes 20240421 to 20240520 when the closing day is not 31.
                GetMonthLater(intLastNipoSYmd, m_clsMain.NippoStYmd)
            Else
                m_clsMain.NippoStYmd = 0
            End If

            If intLastNipoEYmd <> 0 Then
                GetMonthLater(intLastNipoEYmd, m_clsMain.NippoEdYmd)
            Else
                m_clsMain.NippoEdYmd = 0
            End If

            m_clsMain.ZenTuki = intZengetuKyuyo

            ' A new record inherits the previous period's base days. An existing one keeps its
            ' loaded value, and that value is copied into intKijyunDay.
            If intNewKbn = 0 Then
                m_clsMain.KijyunDay = intKijyunDay
            Else
                intKijyunDay = m_clsMain.KijyunDay
            End If

        ElseIf intRet = KYS_RTN_NODATA Then

            ' With no SF010 row all four are cleared, so CheckInput blocks a monthly save until
            ' the span is entered.
            m_clsMain.NippoStYmd = 0
            m_clsMain.NippoEdYmd = 0
            m_clsMain.ZenTuki = 0
            m_clsMain.KijyunDay = 0

        Else
            ' A False result makes InitialMainData close the dialog.
            Return False
        End If

        ' Bonus periods hide the work-report span and base days, and monthly periods hide the
        ' previous-pay field. This matches what CheckInput checks for each kind.
        If intShoKyuKbn = 2 Then
            lblNippoSt.Visibility = Visibility.Collapsed
            lblNippoEd.Visibility = Visibility.Collapsed
            lblKijyun.Visibility = Visibility.Collapsed
            xtxtNippoStYmd.Visibility = Visibility.Collapsed
            xtxtNippoEdYmd.Visibility = Visibility.Collapsed
            grdKijyun.Visibility = Visibility.Collapsed
        Else
            lblZenTuki.Visibility = Visibility.Collapsed
            grdZenTuki.Visibility = Visibility.Collapsed
        End If

        ' 再作成 and 削除 make sense only for a record that already exists.
        If intNewKbn = 0 Then
            btnRecreate.IsEnabled = False
            btnDelete.IsEnabled = False
        Else
            btnRecreate.IsEnabled = True
            btnDelete.IsEnabled = True
        End If

LOOP_EXIT:
        ' The processing month can be typed only when neither SetDataBinding nor SetDefault gave
        ' it a value.
        xtxtSyoriYm.IsEnabled = (m_clsMain.SyoriYm = 0)
        Return True
    End Function
    ''' <summary>
    ''' データの初期表示
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub InitialMainData()

        '画面の初期化
        Me.DataContext = Nothing

        '新しいデータの作成
        If Not m_clsMain Is Nothing Then
            ' Detaching stops the discarded instance from raising IsEdited.
            RemoveHandler m_clsMain.PropertyChanged, AddressOf DataMain_PropertyChanged
        End If
        ' SetDataBinding replaces this instance with one built from the database row.
        m_clsMain = New ClsSetNewYmMain


        '画面の設定
        Me.DataContext = m_clsMain

        ' This must run before SetDefault, because bonus periods and existing records read values
        ' it loads into m_clsMain. Its return code is not checked here.
        SetDataBinding()

        'データのセット
        If SetDefault() = False Then

            Me.Close()
            Exit Sub
        End If
    End Sub

#End Region

#Region " データバインディング "
    ''' <summary>
    ''' データのセット
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function SetDataBinding() As Integer
        Dim strSQL As String
        Dim dtbData As DataTable

        Dim intSakuseiYmd As Integer
        Dim intRet As Integer
        Dim intRetZenKlkYm As Integer

        Try

            '前回計算年月の取得
            strSQL = String.Format("SELECT 賞与税計算用前回給与月数 FROM SF010 WHERE 会社コード = {0} AND 処理月数 = {1}", f_intCompCode, f_intSyoriTuki)
            ' Reads this period's previous-pay period number. When it is nonzero, it names the
            ' SF001 column read as 前回給与年月; e.g. 13 reads 年月13.
            intRet = CkrFunc.CnvCInt(f_clsConKyu.ExecuteScaler(strSQL), 0)

            If intRet <> 0 Then

                ' Column names are built from the period number, so period 5 reads 年月5 and 支給年月日5.
                ' The LEFT JOIN keeps the SF001 row when SF010 has no row for the period.
                strSQL = String.Format("SELECT SF001.年月{0} AS 年月, 
                       SF001.支給年月日{1} AS 支給年月日, 
                       SF001.年月{2} AS 前回給与年月, 
                       SF010.作業日報期間開始 AS 作業日報期間開始, 
                       SF010.作業日報期間終了 AS 作業日報期間終了, 
                       SF010.賞与税計算用前回給与月数 AS 賞与税計算用前回給与月数,
                       SF010.給与配賦対象月数 AS 給与配賦対象月数,
                       SF010.給与賃金台帳累積回数 AS 給与賃金台帳累積回数,
                       SF010.月基準日数 AS 月基準日数
                       FROM SF001 
                       LEFT JOIN SF010 ON 
                       SF001.会社コード = SF010.会社コード 
                       AND SF010.処理月数={3} 
                       WHERE SF001.会社コード={4} ",
                                    f_intSyoriTuki,
                                    f_intSyoriTuki, intRet, f_intSyoriTuki,
                                    f_intCompCode)
            Else

                ' Same query, but with no previous-pay period 前回給与年月 is a constant 0.
                strSQL = String.Format("SELECT SF001.年月{0} AS 年月, 
                       SF001.支給年月日{1} AS 支給年月日, 
                       0 AS 前回給与年月, 
                       SF010.作業日報期間開始 AS 作業日報期間開始, 
                       SF010.作業日報期間終了 AS 作業日報期間終了, 
                       SF010.賞与税計算用前回給与月数 AS 賞与税計算用前回給与月数,
                       SF010.給与配賦対象月数 AS 給与配賦対象月数,
                       SF010.給与賃金台帳累積回数 AS 給与賃金台帳累積回数,
                       SF010.月基準日数 AS 月基準日数
                       FROM SF001 
                       LEFT JOIN SF010 ON 
                       SF001.会社コード = SF010.会社コード 
                       AND SF010.処理月数={2} 
                       WHERE SF001.会社コード={3} ",
                                    f_intSyoriTuki,
                                    f_intSyoriTuki, f_intSyoriTuki,
                                    f_intCompCode)
            End If

            '支給年月日、作成年月日を取得
            dtbData = f_clsConKyu.GetDataTable(strSQL)

            'データの存在チェック
            If dtbData.Rows.Count = 0 Then

                Return KYS_RTN_ERROR
            End If


            For Each dtr As DataRow In dtbData.Rows

                ' A nonzero pay date for this period marks the record as already created.
                intSakuseiYmd = CnvCInt(dtr.Item("支給年月日"), 0)
                If intSakuseiYmd = 0 Then
                    intNewKbn = 0
                    intRetZenKlkYm = KYS_RTN_NODATA
                Else
                    intNewKbn = 1
                    intRetZenKlkYm = KYS_RTN_NORMAL
                End If

                '明細の表示
                m_clsMain = New ClsSetNewYmMain(dtr)

                '前回給月年月設定
                If CnvCInt(dtr.Item("支給年月日"), 0) <> 0 Then
                    ' Turns yyyymm into the first of the month, e.g. 202403 becomes 20240301.
                    m_clsMain.ZenYm = CnvCInt(dtr.Item("前回給与年月"), 0) * 100 + 1
                    xtxtZenTukiYm.Value = CkrFunc.ConvertDate.convertEra(m_clsMain.ZenYm, ENM_GNEGO_CONV.ENM_EraNameAndTheYearOfTheEra, f_clsConCom)
                Else
                    xtxtZenTukiYm.Value = ""
                End If

                ' Joins the year and month-day parts, e.g. 2024 and 315 give 20240315.
                intSakuseiYmd = m_clsMain.SakuseiY * 10000 + m_clsMain.SakuseiMd
                If intSakuseiYmd <> 0 Then
                    xtxtSakuseiYmd.Value = CkrFunc.ConvertDate.convertEra(intSakuseiYmd, ENM_GNEGO_CONV.ENM_EraNameAndTheYear, f_clsConCom)
                Else
                    ' An empty creation date reads 未処理 for a new record and 不明 for an existing
                    ' one.
                    If intNewKbn = 0 Then
                        xtxtSakuseiYmd.Value = "（未処理）"
                    Else
                        xtxtSakuseiYmd.Value = "（不明）"
                    End If
                End If

            Next


            '画面の設定
            Me.DataContext = m_clsMain

            'イベントハンドラの設定
            AddHandler m_clsMain.PropertyChanged, AddressOf DataMain_PropertyChanged

            ' Cleared after the handler is attached, so only user edits made after loading count.
            IsEdited = False


        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")

            Return KYS_RTN_ERROR
        End Try

        ' NODATA when this period has no pay date yet, NORMAL when it has one, taken from the last
        ' row.
        Return intRetZenKlkYm

    End Function
#End Region

#Region "UPDATE処理"
    ''' <summary>
    ''' データ更新処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function UpdateMainData() As Integer

        Dim intRet As Integer
        Dim intShoriTuki As Integer
        Dim strSql As String
        Dim intKijyunDay As Integer


        ' SF010 stores base days in hundredths, so 20.5 becomes 2050. This local hides the Decimal
        ' field of the same name.
        intKijyunDay = CkrFunc.CnvCInt(m_clsMain.KijyunDay * 100, 0)

        Try
            f_clsConKyu.Open()

            ' Every write below shares this transaction. Each failure path rolls back before
            ' returning.
            f_clsConKyu.BeginTransaction()

            '履歴ファイルの削除
            If f_intKbn = 1 Then
                ' Deletes this period's history rows using mode argument 2; UpdateMainData2 passes
                ' 1.
                intRet = KysDb.DelRireki(f_clsConKyu, 2, intShoKyuKbn, f_intCompCode, f_intSyoriTuki)
                If intRet = KYS_RTN_ERROR Then
                    f_clsConKyu.RollbackTransaction()

                    Return KYS_RTN_ERROR
                End If

                ' Clearing the flag sends the recreate through the new-record branch below.
                intNewKbn = 0
            End If

            '履歴ファイルの追加
            If intNewKbn = 0 Then

                If f_intSyoriTuki <> 19 Then
                    If intShoKyuKbn = 2 Then
                        ' Bonus periods pass the user's ZenTuki as the last argument.
                        intRet = KysDb.SetRireki2(f_clsConKyu, f_intCompCode, f_intSyoriTuki, _
                                                  m_clsMain.SyoriYm, m_clsMain.SikyuYmd, _
                                                  m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, m_clsMain.ZenTuki)
                    Else
                        ' Monthly periods pass the previous period number, e.g. 6 for period 7.
                        intRet = KysDb.SetRireki2(f_clsConKyu, f_intCompCode, f_intSyoriTuki, _
                                                  m_clsMain.SyoriYm, m_clsMain.SikyuYmd, _
                                                  m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, f_intSyoriTuki - 1)
                    End If

                    If intRet = KYS_RTN_ERROR Then
                        f_clsConKyu.RollbackTransaction()

                        Return KYS_RTN_ERROR
                    ElseIf intRet = 2 Then

                        ' Result 2 means the record already exists. The method rolls back and
                        ' returns normal, so the caller closes with True while the p_ properties
                        ' keep their earlier values.
                        CkrMessage.ShowInfomation("指定された月の履歴レコードは既に作成されています。")

                        f_clsConKyu.RollbackTransaction()
                        Return KYS_RTN_NORMAL
                    End If

                    If intShoKyuKbn = 2 Then
                        ' Bonus periods store the chosen previous-pay period in SF010.
                        strSql = String.Format("UPDATE SF010 SET 賞与税計算用前回給与月数 = {0} WHERE 会社コード={1} AND 処理月数 = {2} ",
                                               m_clsMain.ZenTuki, f_intCompCode, f_intSyoriTuki)
                        f_clsConKyu.ExecuteNonQuery(strSql)
                    Else
                        ' SetRireki2 carries the base days from the period before, so the typed
                        ' value is written over them.
                        f_clsConKyu.ExecuteNonQuery("UPDATE SF010 SET 月基準日数 = @月基準日数 WHERE 会社コード = @会社コード AND 処理月数 = @処理月数",
                                                    New SqlClient.SqlParameter("@月基準日数", intKijyunDay),
                                                    New SqlClient.SqlParameter("@会社コード", f_intCompCode),
                                                    New SqlClient.SqlParameter("@処理月数", f_intSyoriTuki))
                    End If


                Else

                    Dim intMaeTuki As Integer = 0
                    ' Period 19 is copied from a source period: 20 if it has a history record,
                    ' otherwise the latest of 13 down to 0.
                    intRet = KysDb.CheckRirekiKaisha(f_clsConKyu, f_intCompCode, 20)
                    If intRet = KYS_RTN_NORMAL Then
                        intMaeTuki = 20

                    ElseIf intRet = KYS_RTN_NODATA Then

                        ' The search stops at the first NORMAL or ERROR. If none is found,
                        ' intMaeTuki stays 0 and SetRireki2 receives 0.
                        For intShoriTuki = 13 To 0 Step -1

                            intRet = KysDb.CheckRirekiKaisha(f_clsConKyu, f_intCompCode, intShoriTuki)
                            If intRet = KYS_RTN_ERROR Then
                                intMaeTuki = -1
                            ElseIf intRet = KYS_RTN_NORMAL Then
                                intMaeTuki = intShoriTuki
                            End If
                            If intMaeTuki <> 0 Then
                                Exit For
                            End If
                        Next
                    Else
                        ' An error from the first check stops the save.
                        intMaeTuki = -1
                    End If

                    If intMaeTuki = -1 Then
                        f_clsConKyu.RollbackTransaction()

                        Return KYS_RTN_ERROR
                    Else
                        intRet = KysDb.SetRireki2(f_clsConKyu, f_intCompCode, f_intSyoriTuki, _
                                                       m_clsMain.SyoriYm, m_clsMain.SikyuYmd, _
                                                       m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, intMaeTuki)
                    End If

                    If intRet = KYS_RTN_ERROR Then
                        f_clsConKyu.RollbackTransaction()

                        Return KYS_RTN_ERROR
                    ElseIf intRet = 2 Then

                        CkrMessage.ShowInfomation("指定された月の履歴レコードは既に作成されています。")

                        f_clsConKyu.RollbackTransaction()
                        Return KYS_RTN_NORMAL
                    End If

                    ' The new period 19 record gets the typed work-report span and base days.
                    strSql = String.Format("UPDATE SF010 SET 作業日報期間開始 = {0}, 作業日報期間終了 = {1}, 月基準日数 = {2} WHERE 会社コード={3} AND 処理月数 = {4} ",
                                           m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, intKijyunDay, f_intCompCode, f_intSyoriTuki)

                    f_clsConKyu.ExecuteNonQuery(strSql)


                End If

            Else
                '履歴ファイルの更新

                'SF001：年月
                strSql = String.Format("UPDATE SF001 SET 年月{0} = {1}, 支給年月日{0} = {2} WHERE 会社コード={3} ", f_intSyoriTuki,
                                       m_clsMain.SyoriYm,
                                       m_clsMain.SikyuYmd,
                                       f_intCompCode)
                ' For an existing record, overwrites this period's month and pay date, e.g. 年月5
                ' and 支給年月日5 for period 5.
                f_clsConKyu.ExecuteNonQuery(strSql)

                'SF010：作業日報期間
                If intShoKyuKbn <> 2 Then
                    ' Monthly periods also store base days; bonus periods store only the span.
                    strSql = String.Format("UPDATE SF010 SET 作業日報期間開始 = {0}, 作業日報期間終了 = {1}, 月基準日数 = {2} WHERE 会社コード={3} AND 処理月数 = {4} ",
                                           m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, intKijyunDay, f_intCompCode, f_intSyoriTuki)
                    f_clsConKyu.ExecuteNonQuery(strSql)
                Else
                    strSql = String.Format("UPDATE SF010 SET 作業日報期間開始 = {0}, 作業日報期間終了 = {1} WHERE 会社コード={2} AND 処理月数 = {3} ",
                                           m_clsMain.NippoStYmd, m_clsMain.NippoEdYmd, f_intCompCode, f_intSyoriTuki)
                    f_clsConKyu.ExecuteNonQuery(strSql)
                End If
            End If


            ' Moves the company's current-period pointer. Periods 1-13 also set the pay counter,
            ' 14-18 set the bonus counter, and the rest set only 現在処理月.
            If f_intSyoriTuki <= 13 Then
                strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0}, 現在給与処理月数 = {0} WHERE 会社コード={1} ", f_intSyoriTuki, f_intCompCode)
                f_clsConKyu.ExecuteNonQuery(strSql)
            ElseIf f_intSyoriTuki >= 14 AndAlso f_intSyoriTuki <= 18 Then
                strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0}, 現在賞与処理月数 = {0} WHERE 会社コード={1} ", f_intSyoriTuki, f_intCompCode)
                f_clsConKyu.ExecuteNonQuery(strSql)
            Else
                strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0} WHERE 会社コード={1} ", f_intSyoriTuki, f_intCompCode)
                f_clsConKyu.ExecuteNonQuery(strSql)
            End If


            ' Output for the caller. p_intKijyunDay is in hundredths, and p_intZenTuki is not set
            ' here.
            p_intSyoriTuki = f_intSyoriTuki
            p_intSyoriYm = m_clsMain.SyoriYm
            p_intShikyuYmd = m_clsMain.SikyuYmd
            p_intNipoSYmd = m_clsMain.NippoStYmd
            p_intNipoEYmd = m_clsMain.NippoEdYmd
            p_intKijyunDay = intKijyunDay


            ' The commit happens before GetShoriTsuki, so an error from that call returns ERROR
            ' after the data is already saved.
            f_clsConKyu.CommitTransaction()

            intRet = KysDb.GetShoriTsuki(f_clsConKyu, f_intCompCode)
            If intRet = KYS_RTN_ERROR Then
                Return KYS_RTN_ERROR
            End If

        Catch ex As Exception
            f_clsConKyu.RollbackTransaction()
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return KYS_RTN_ERROR
        Finally
            ' Runs on every path, including the early Returns inside Try.
            f_clsConKyu.Close()
        End Try

        Return KYS_RTN_NORMAL
    End Function

    ''' <summary>
    ''' データ更新処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function UpdateMainData2() As Integer

        Dim intRet As Integer
        Dim intShoriTuki As Integer
        Dim intIdx As Integer
        Dim strSql As String
        Dim strFld As String

        Try
            f_clsConKyu.Open()

            f_clsConKyu.BeginTransaction()

            '履歴ファイルの削除
            intRet = KysDb.DelRireki(f_clsConKyu, 1, intShoKyuKbn, f_intCompCode, f_intSyoriTuki)
            ' The history delete and the pointer updates below commit or roll back together.
            If intRet = KYS_RTN_ERROR Then
                f_clsConKyu.RollbackTransaction()

                Return KYS_RTN_ERROR
            End If

            If f_intSyoriTuki <> 19 AndAlso f_intSyoriTuki <> 20 Then
                ' Most periods step back by one: 10 goes to 9 and 1 goes to 0.
                intShoriTuki = f_intSyoriTuki - 1
            Else
                Dim intTuki As Integer = 0

                For Each dtr As DataRow In dtbSF001.Rows

                    ' Periods 19 and 20 go back to the latest of 13 down to 1 that has a 年月 in
                    ' dtbSF001, or to 0 when none has one.
                    intTuki = 13
                    Do
                        strFld = String.Format("年月{0}", intTuki)

                        If CkrFunc.CnvCInt(dtr.Item(strFld), 0) <> 0 Then
                            Exit Do
                        End If

                        intTuki = intTuki - 1
                    Loop While intTuki >= 1

                Next
                intShoriTuki = intTuki
            End If

            ' Monthly targets set the pay counter. Bonus and higher periods go through the branch
            ' below, which sets the bonus counter instead.
            If f_intSyoriTuki <= 13 OrElse f_intSyoriTuki = 19 _
                    OrElse f_intSyoriTuki = 20 Then
                strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0}, 現在給与処理月数 = {0} WHERE 会社コード={1} ", intShoriTuki, f_intCompCode)
                f_clsConKyu.ExecuteNonQuery(strSql)
            Else

                ' Deleting bonus period 14 steps back to the latest of 13 down to 1 that has a
                ' processing month, or to 0 when none has one.
                If intShoriTuki = 13 Then

                    For Each dtr As DataRow In dtbSF001.Rows

                        intIdx = 13
                        Do
                            strFld = String.Format("年月{0}", intIdx)

                            If CkrFunc.CnvCInt(dtr.Item(strFld), 0) <> 0 Then
                                intShoriTuki = intIdx
                                Exit Do
                            End If

                            intIdx = intIdx - 1
                        Loop While intIdx >= 1

                        If intIdx = 0 Then
                            intShoriTuki = 0
                        End If
                    Next

                End If
                ' Deleting 16 goes to 15 and sets the bonus counter to 15. Deleting 34 goes to 33
                ' and sets it to 0.
                If intShoriTuki >= 14 AndAlso intShoriTuki <= 18 Then
                    strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0}, 現在賞与処理月数 = {0} WHERE 会社コード={1} ",
                                           intShoriTuki, f_intCompCode)
                Else
                    strSql = String.Format("UPDATE SF001 SET 現在処理月 = {0}, 現在賞与処理月数 = 0 WHERE 会社コード={1} ",
                                           intShoriTuki, f_intCompCode)
                End If

                f_clsConKyu.ExecuteNonQuery(strSql)
            End If

            ' Changing the Shared period here makes the InitialMainData call that BtnDelete_Click
            ' makes next load the previous period.
            f_intSyoriTuki = intShoriTuki

            p_intSyoriTuki = f_intSyoriTuki
            p_intSyoriYm = m_clsMain.SyoriYm
            p_intShikyuYmd = m_clsMain.SikyuYmd
            p_intNipoSYmd = m_clsMain.NippoStYmd
            p_intNipoEYmd = m_clsMain.NippoEdYmd

            f_clsConKyu.CommitTransaction()

            ' Like UpdateMainData, this runs after commit, so an error here follows a saved
            ' delete.
            intRet = KysDb.GetShoriTsuki(f_clsConKyu, f_intCompCode)
            If intRet = KYS_RTN_ERROR Then
                Return KYS_RTN_ERROR
            End If

        Catch ex As Exception
            f_clsConKyu.RollbackTransaction()
            Call CkrMessage.ShowErrorMessage(ex, "")

            Return KYS_RTN_ERROR
        Finally
            ' Closes the connection on every path.
            f_clsConKyu.Close()
        End Try

        Return KYS_RTN_NORMAL
    End Function

#End Region

#Region " データチェック "
    ''' <summary>
    ''' 入力情報のチェック
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function CheckInput() As Integer

        Dim intBaseDay As Integer
        Dim intStartYear As Integer
        Dim intStartDay As Integer
        Dim intStartMon As Integer
        Dim intEndDay As Integer
        Dim intEndMon As Integer
        Dim intEndNisu As Integer

        '処理年月
        If m_clsMain.SyoriYm = 0 Then

            ' Each check shows a message, focuses a field where one is set and returns NODATA at
            ' the first failure. Callers treat any result other than NORMAL as a stop.
            CkrMessage.ShowInfomation("処理年月が未入力です。")

            xtxtSyoriYm.Focus()

            Return KYS_RTN_NODATA
        End If

        '支給年月日（自）
        If m_clsMain.SikyuYmd = 0 Then

            CkrMessage.ShowInfomation("支給年月日が未入力です。")

            xtxtSikyuYmd.Focus()

            Return KYS_RTN_NODATA
        End If


        ' Monthly periods check the work-report span and base days. Bonus periods check only the
        ' previous-pay period.
        If intShoKyuKbn = 1 Then

            '作業日報期間(開始)
            If m_clsMain.NippoStYmd = 0 Then

                CkrMessage.ShowInfomation("入力された作業日報期間（開始）が不正です。")

                xtxtNippoStYmd.Focus()

                Return KYS_RTN_NODATA
            End If

            '作業日報期間(終了)
            If m_clsMain.NippoEdYmd = 0 Then

                CkrMessage.ShowInfomation("入力された作業日報期間（終了）が不正です。")

                xtxtNippoEdYmd.Focus()

                Return KYS_RTN_NODATA
            End If

            ' Base days are rounded up before the range check, so 20.5 counts as 21.
            intBaseDay = CnvCInt(Math.Ceiling(m_clsMain.KijyunDay), 0)
            ' Splits yyyymmdd into parts. The months are compared by number only.
            intStartYear = m_clsMain.NippoStYmd \ 10000
            intStartMon = (m_clsMain.NippoStYmd Mod 10000) \ 100
            intStartDay = m_clsMain.NippoStYmd Mod 100
            intEndDay = m_clsMain.NippoEdYmd \ 10000
            intEndMon = (m_clsMain.NippoEdYmd Mod 10000) \ 100
            intEndDay = m_clsMain.NippoEdYmd Mod 100
            If intStartMon = intEndMon Then
                ' Same month: 20240401 to 20240430 gives 30, so base days must be between 1 and
                ' 30.
                intEndNisu = intEndDay - intStartDay + 1
                If intBaseDay < 1 OrElse intBaseDay > intEndNisu Then

                    CkrMessage.ShowInfomation("入力された月基準日数が範囲外です。　   　" & vbNewLine & vbNewLine & _
                                              "１～" & String.Format("{0}", intEndNisu) & "の範囲で入力して下さい。")

                    Return KYS_RTN_NODATA
                End If
            Else
                ' Across months, the count is the days left in the start month plus the end day.
                ' For 20240421 to 20240520 that is 30 - 21 + 1 = 10, plus 20, giving 30.
                Select Case intStartMon
                    Case 1, 3, 5, 7, 8, 10, 12
                        intEndNisu = 31 - intStartDay + 1
                    Case 4, 6, 9, 11
                        intEndNisu = 30 - intStartDay + 1
                    Case 2
                        ' Every year divisible by 4 counts as a leap year here.
                        If intStartYear Mod 4 = 0 Then
                            intEndNisu = 29 - intStartDay + 1
                        Else
                            intEndNisu = 28 - intStartDay + 1
                        End If
                    ' Any other month number leaves the count at 0 before the end day is added.
                    Case Else
                End Select

                intEndNisu = intEndNisu + intEndDay
                If intBaseDay < 1 OrElse intBaseDay > intEndNisu Then

                    CkrMessage.ShowInfomation("入力された月基準日数が範囲外です。　   　" & vbNewLine & vbNewLine & _
                                              "１～" & String.Format("{0}", intEndNisu) & "の範囲で入力して下さい。")

                    Return KYS_RTN_NODATA
                End If

            End If


        Else

            '前回給月年月
            If m_clsMain.ZenTuki = 0 Then

                CkrMessage.ShowInfomation(KYS_MSG_ZENKYUTUKIINVALID)

                xtxtNippoEdYmd.Focus()

                Return KYS_RTN_NODATA
            End If

            ' On an existing bonus period, ZenTuki may change only through 再作成 or 削除 (intCallKbn 1
            ' or 2).
            If intNewKbn = 1 AndAlso intZengetuKyuyo <> m_clsMain.ZenTuki _
                AndAlso intCallKbn = 0 Then

                CkrMessage.ShowInfomation(KYS_MSG_ZENKYUTUKINOCHG)

                Return KYS_RTN_NODATA
            End If

        End If

        Return KYS_RTN_NORMAL
    End Function


#End Region

    ''' <summary>
    ''' SF001取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Get_SF001() As Integer
        Dim strSql As String


        '支給年月日、作成年月日を取得

        strSql = String.Format("SELECT * FROM SF001 INNER JOIN SF000 ON SF001.会社コード = SF000.現在処理会社コード WHERE (SF000.ID = 1) ")

        Try
            ' Loads the SF001 row of the company named in SF000 row 1's 現在処理会社コード, not of
            ' f_intCompCode.
            dtbSF001 = f_clsConKyu.GetTableSchema(strSql, True)

            'データの存在チェック
            If dtbSF001.Rows.Count <= 0 Then

                Return KYS_RTN_NODATA
            End If

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")

            Return KYS_RTN_ERROR
        End Try

        Return KYS_RTN_NORMAL
    End Function

    ''' <summary>
    ''' 1か月後の日付を求める
    ''' </summary>
    ''' <param name="intYmd">
    ''' </param>
    ''' <param name="intYmdZ">
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Public Sub GetMonthLater(ByVal intYmd As Integer, ByRef intYmdZ As Integer)
        Dim intY As Integer
        Dim intM As Integer
        Dim intD As Integer
        Dim strDate As String
        Dim dteData As DateTime
        Dim dteData2 As DateTime

        ' Splits yyyymmdd, e.g. 20240131 gives 2024, 1 and 31.
        intY = intYmd \ 10000
        intM = (intYmd Mod 10000) \ 100
        intD = intYmd Mod 100

        strDate = String.Format("{0}/{1}/{2}", intY, intM, intD)

        ' AddMonths clamps to the end of a shorter month, so 20240131 becomes 20240229.
        dteData = DateTime.Parse(strDate)
        dteData2 = dteData.AddMonths(1)
        strDate = dteData2.ToString("yyyyMMdd")
        intYmdZ = CnvCInt(strDate, 0)
        ' With closing day 31, any date other than the 1st snaps to month end: 20240430 gives
        ' 20240530, which becomes 20240531.
        If intNippouSime = 31 AndAlso intD <> 1 Then
            Dim intLastDay As Integer
            ' Despite its name, this holds the yyyymm part of the result.
            intLastDay = intYmdZ \ 100
            intY = intYmdZ \ 10000
            intM = (intYmdZ Mod 10000) \ 100

            Select Case intM
                Case 1, 3, 5, 7, 8, 10, 12
                    intD = 31
                Case 4, 6, 9, 11
                    intD = 30
                Case Else
                    ' Every year divisible by 4 counts as a leap year.
                    If intY Mod 4 = 0 Then
                        intD = 29
                    Else
                        intD = 28
                    End If
            End Select

            intYmdZ = intLastDay * 100 + intD

        End If
    End Sub

    ''' <summary>
    ''' SF010取得
    ''' </summary>
    ''' <param name="intTukisu"></param>
    ''' <param name="intNippoStYmd"></param>
    ''' <param name="intNippoEdYmd"></param>
    ''' <param name="intZengetuKyuyo"></param>
    ''' <param name="intKijyunDay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Get_SF010(ByVal intTukisu As Integer, ByRef intNippoStYmd As Integer, _
                              ByRef intNippoEdYmd As Integer, ByRef intZengetuKyuyo As Integer,
                              ByRef intKijyunDay As Decimal) As Integer

        Dim strSql As String
        Dim dtbData As DataTable

        Try
            ' Reads the row of the period passed in, which SetDefault chooses as the start period.
            strSql = String.Format("SELECT 作業日報期間開始, 作業日報期間終了, 賞与税計算用前回給与月数, 月基準日数, 作業日報締日 FROM SF010 WHERE 会社コード = {0} AND 処理月数 = {1} ",
                                   f_intCompCode, intTukisu)

            dtbData = f_clsConKyu.GetTableSchema(strSql, True)


            If dtbData.Rows.Count > 0 Then

                ' With several rows, the last row's values win.
                For Each dtr As DataRow In dtbData.Rows
                    '年月の取得

                    intNippoStYmd = CnvCInt(dtr.Item("作業日報期間開始"), 0)

                    intNippoEdYmd = CnvCInt(dtr.Item("作業日報期間終了"), 0)

                    intZengetuKyuyo = CnvCInt(dtr.Item("賞与税計算用前回給与月数"), 0)

                    ' Converts stored hundredths to days, e.g. 2050 becomes 20.5.
                    intKijyunDay = CkrFunc.CnvCDec(CnvCInt(dtr.Item("月基準日数"), 0) / 100D, 0)

                    ' This side effect sets the closing day that later GetMonthLater calls depend
                    ' on.
                    intNippouSime = CnvCInt(dtr.Item("作業日報締日"), 0)

                Next
            Else

                ' With no row the ByRef values keep what was passed; SetDefault sets them to 0
                ' beforehand.
                Return KYS_RTN_NODATA
            End If

        Catch ex As Exception

            CkrMessage.ShowErrorMessage(ex, "")

            Return KYS_RTN_ERROR
        End Try

        Return KYS_RTN_NORMAL
    End Function

End Class
