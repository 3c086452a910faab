' A WPF dialog that lists one company's payroll processing months from the payroll database and
' returns the chosen row through public properties. The constructor picks a year class from the
' incoming processing month, checks the matching radio button and fills the grid with
' SetDataBinding. When the content has rendered, SelectRecord activates the row whose month
' matches. Each radio click reloads the grid for another year class. OK or a double-click copies
' the active row into the properties and sets DialogResult; cancel sets it to False. The
' connection is a Shared field that every new instance reassigns, and it is opened and closed
' around each load.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports CKRCOMCONTROL
Imports CKRBASELIBRARY
Imports CKYBASELIBRARY
Imports System.Windows.Controls
Imports System.Windows
Imports Infragistics.Windows.DataPresenter
Imports COMLIBRARY

Partial Public Class CkyGetZengetuKazei

    ''' <summary>
    ''' SelectRow フィールド
    ''' </summary>
    ''' <remarks>この画面からの値取得で使用される</remarks>
    Public Property IsCompCd As Integer
    ''' <summary>
    ''' Holds the caller's processing month on entry, which SelectRecord uses to preselect a row.
    ''' After OK it holds the selected row's month.
    ''' </summary>
    Public Property IsShoriMonth As Integer
    Public Property IsShoriKbn As Integer
    ''' <summary>
    ''' Stores an ENM_NENDO_KBN value as Integer, and SetDataBinding uses it to choose the range of
    ''' months to query.
    ''' </summary>
    Public Property IsShoriNendo As Integer
    ''' <summary>
    ''' Ym, FirstDay, LastDay, IsDspYm and IsPayDay are written only by SetGridDataValue, so they
    ''' stay at their defaults until a row is confirmed with OK.
    ''' </summary>
    Public Property IsYm As Integer
    Public Property IsFirstDay As Integer
    Public Property IsLastDay As Integer

    Public Property IsDspYm As String

    Public Property IsPayDay As Integer

    ''' <summary>
    ''' 処理区分
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ENM_SHORI_KBN

        ''' <summary>給与</summary>
        Kyuyo = 1
        ''' <summary>賞与</summary>
        Shoyo = 2
        ''' <summary>給与賞与</summary>
        ShoriAll

    End Enum
    ''' <summary>
    ''' 年度区分
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ENM_NENDO_KBN

        ''' <summary>本年</summary>
        HonNen = 1
        ''' <summary>前年</summary>
        ZenNen
        ''' <summary>前々年</summary>
        ZenZenNen

    End Enum

    ''' <summary>
    ''' 給与用SQLダイレクト
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared f_clsConKyu As COMLIBRARY.DataConnection

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer)

        ' インスタンス作成
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        '給与データベース接続用クラスのインスタンスを作成
        f_clsConKyu = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringKyu)

        ' A failure here is only shown as a message, so the dialog still opens, possibly with an
        ' empty grid.
        Try
            IsShoriKbn = ENM_SHORI_KBN.Kyuyo

            IsCompCd = CompCd
            IsShoriMonth = ShoriMonth

            'ダイアログのタイトルを決定
            Me.xtxtTitle.Content = "前月給与計算月を選択してください"

            ' Process months up to 20 map to the current year, 21 to 40 to the previous year, and
            ' above 40 to the year before, so 25 selects ZenNen.
            If IsShoriMonth <= 20 Then
                IsShoriNendo = ENM_NENDO_KBN.HonNen
            ElseIf IsShoriMonth >= 21 AndAlso IsShoriMonth <= 40 Then
                IsShoriNendo = ENM_NENDO_KBN.ZenNen
            Else
                IsShoriNendo = ENM_NENDO_KBN.ZenZenNen
            End If

            '年度区分ラジオボタン設定
            '新名称secNendo → docNendoに変更
            CkrFunc.IsCheckedEnumValue(Me.docNendo, GetType(ENM_NENDO_KBN), IsShoriNendo)

            '画面にデータを表示する
            Call SetDataBinding()

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex)
        End Try

        ' The handler is attached outside the Try, so a double-click still reaches the OK logic
        ' when the first load failed.
        AddHandler xdgdDialog.MouseDoubleClick, AddressOf XdgdDialog_MouseDoubleClick

    End Sub

    ''' <summary>
    ''' ダイアログ表示完了イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CkrGetYm_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        ' ContentRendered fires after the constructor has bound the grid, so the records already
        ' exist for SelectRecord to search.
        Try

            'カレントレコードの表示
            Call SelectRecord()

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' OKボタンクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CkrSelectDialogButton_OnOkClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick

        Try

            '選択レコードの値を格納
            Call SetGridDataValue()

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' グリッドダブルクリックイベント（OKボタンと同じ）
    ''' </summary>
    Private Sub XdgdDialog_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' A double-click passes its arguments straight to the OK handler, which ignores them, so
        ' both paths run SetGridDataValue in the same way.
        Call CkrSelectDialogButton_OnOkClick(sender, e)
    End Sub

    ''' <summary>
    ''' キャンセルボタンクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CkrSelectDialogButton_OnCancelClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try

            '前画面にResult値を返す
            Me.DialogResult = False

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' 選択データを格納する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetGridDataValue()

        '選択レコードの情報を格納する
        Dim actRecord As DataRecord = Me.xdgdDialog.ActiveRecord
        ' With no active record the dialog returns False, as cancel does, and the Is* properties
        ' keep their earlier values.
        If Not IsNothing(actRecord) Then

            Me.IsShoriMonth = CkrFunc.CnvCInt(actRecord.Cells("ShoriMonth").Value) 'DB処理月とかぶっているのでプロパティ名とカラム名を相違させています。

            Me.IsYm = CkrFunc.CnvCInt(actRecord.Cells("Ym").Value)

            Me.IsFirstDay = CkrFunc.CnvCInt(actRecord.Cells("FirstDay").Value)
            Me.IsLastDay = CkrFunc.CnvCInt(actRecord.Cells("LastDay").Value)
            Me.IsPayDay = CkrFunc.CnvCInt(actRecord.Cells("PayDay").Value)
            Me.IsDspYm = CkrFunc.CnvCStr(actRecord.Cells("YmDsp").Value)

            ' On a window shown with ShowDialog, setting DialogResult closes it, and the value
            ' becomes the ShowDialog result.
            Me.DialogResult = True

        Else
            Me.DialogResult = False

        End If

    End Sub

    ''' <summary>
    ''' ページ一覧にデータをセットする
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetDataBinding() As Boolean

        ' The SQL text is built by formatting. IsCompCd is an Integer, so the company filter holds
        ' only its digits.
        Dim strSQL As New Text.StringBuilder
        Dim strWHERE As String = ""

        Dim intShoriMonth As Integer
        Dim strColName As String
        Dim strColNamePayDay As String

        Dim ColGridItemsList As New ObservableCollection(Of GridDataItems)

        '本年度がデフォルトのページ一覧を表示
        '年度区分にて取得月数を決定
        Select Case IsShoriNendo
            Case ENM_NENDO_KBN.ZenNen
                strWHERE = "処理月数 BETWEEN 21 AND 33 "
            Case ENM_NENDO_KBN.ZenZenNen
                strWHERE = "処理月数 BETWEEN 41 AND 53 "
            Case Else
                strWHERE = "(処理月数 BETWEEN 1 AND 13) OR 処理月数 = 19 "
        End Select

        With strSQL
            .AppendLine("SELECT")
            .AppendLine("処理月数")
            .AppendLine(",作業日報期間開始")
            .AppendLine(",作業日報期間終了")
            ' SF001.* brings in the wide per-month columns such as 年月N and 支給年月日N, which the loop
            ' reads by name for each row.
            .AppendLine(",SF001.*")
            ' Each matching SF010 row of the company becomes one grid row, and the LEFT JOIN
            ' attaches that company's SF001 columns to it.
            .AppendLine("FROM SF010")
            .AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")
            ' The brackets keep the OR of the current year inside the company filter. AppendFormat
            ' adds no line break, so the closing bracket keeps ORDER BY apart from the condition.
            .AppendFormat(" WHERE SF010.会社コード={0} AND ({1})", IsCompCd, strWHERE)
            ' Rows come back in ascending month order, which is the order the grid shows and
            ' SelectRecord scans.
            .AppendLine("ORDER BY 処理月数")
        End With

        ' The Finally closes the connection on every path, including the early Return False and
        ' any exception from the reader.
        Try
            '給与用データベース接続オープン
            f_clsConKyu.Open()

            '給与用SQLダイレクトオブジェクトに対象のSQL文を渡し、
            'データリーダーオブジェクトを作成
            Dim dreRead As SqlClient.SqlDataReader = f_clsConKyu.ExecuteReader(strSQL.ToString())
            Using dreRead

                ' An empty result clears the grid and returns False. The callers shown here
                ' discard this return value.
                If dreRead.HasRows = True Then

                    Do Until dreRead.Read = False
                        intShoriMonth = CkrFunc.CnvCInt(dreRead("処理月数"))
                        ' The month number selects which SF001 columns feed the row. For example,
                        ' month 5 reads 年月5 and 支給年月日5, while months 20, 40 and 60 read 年度N and
                        ' 空きN.
                        Select Case intShoriMonth
                            Case 20, 40, 60
                                strColName = String.Format("年度{0}", intShoriMonth)
                                strColNamePayDay = String.Format("空き{0}", intShoriMonth)
                            Case Else
                                strColName = String.Format("年月{0}", intShoriMonth)
                                strColNamePayDay = String.Format("支給年月日{0}", intShoriMonth)
                        End Select

                        '処理月数
                        Dim item As New GridDataItems() With
                                 {.ShoriMonth = intShoriMonth,
                                  .PayDay = CkrFunc.CnvCInt(dreRead(strColNamePayDay)),
                                  .FirstDay = CkrFunc.CnvCInt(dreRead("作業日報期間開始")),
                                  .LastDay = CkrFunc.CnvCInt(dreRead("作業日報期間終了"))
                                  }
                        item.Ym = CkrFunc.CnvCInt(dreRead(strColName))
                        ' The display label comes from the shared helper, built from the month
                        ' number alone.
                        item.YmDsp = CkrCmnFunc.GetKyuyoShoriYM(False, intShoriMonth)

                        ' For months 20, 40 and 60 the three date texts stay blank, while their
                        ' integer values are still stored.
                        Select Case intShoriMonth
                            Case 20, 40, 60
                                item.PayDayDsp = ""
                                item.FirstDayDsp = ""
                                item.LastDayDsp = ""
                            Case Else
                                item.PayDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(item.PayDay)
                                item.FirstDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(item.FirstDay)
                                item.LastDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(item.LastDay)
                        End Select

                        ColGridItemsList.Add(item)
                    Loop
                    '一覧にデータを表示
                    Me.xdgdDialog.DataSource = ColGridItemsList
                Else
                    Me.xdgdDialog.DataSource = Nothing
                    Return False
                End If
            End Using
        Finally
            '給与給与用データベース接続クローズ
            f_clsConKyu.Close()
        End Try

        Return True


    End Function

    ''' <summary>
    ''' グリッドにカレントレコードを設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectRecord()
        'カレントレコードの表示

        If Me.IsShoriMonth > 0 Then
            Dim blnHit As Boolean = False

            ' A linear scan of the top-level records that compares each ShoriMonth cell with
            ' IsShoriMonth and stops at the first match.
            For inti As Integer = 0 To xdgdDialog.Records.Count - 1

                Dim rowData As DataRecord = Me.xdgdDialog.Records(inti)
                If CkrFunc.CnvCInt(rowData.Cells("ShoriMonth").Value).Equals(Me.IsShoriMonth) Then

                    Me.xdgdDialog.ActiveRecord = rowData

                    Me.xdgdDialog.Records(inti).IsActive = True

                    ' The grid is scrolled to its last record before the active one, so the final
                    ' scroll always starts from the end of the list.
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.Records(Me.xdgdDialog.Records.Count - 1))

                    'カレントデータのPCのスクロールバーで選択したデータまでスクロールする
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.ActiveRecord)

                    blnHit = True
                    Exit For
                End If

            Next

            ' With no matching month, or with IsShoriMonth at 0 or below, the grid shows its first
            ' record instead.
            If blnHit = False Then
                Me.xdgdDialog.ExecuteCommand(DataPresenterCommands.RecordFirstDisplayed)
            End If
        Else
            Me.xdgdDialog.ExecuteCommand(DataPresenterCommands.RecordFirstDisplayed)
        End If

    End Sub

    ''' <summary>
    ''' 選択年度区分が変わった場合処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub radHonNen_Click(sender As Object, e As RoutedEventArgs) Handles radHonNen.Click
        ' Each radio button sets its year class and rebuilds the grid. IsShoriMonth is left
        ' unchanged until OK.
        IsShoriNendo = ENM_NENDO_KBN.HonNen
        Call SetDataBinding()
    End Sub

    Private Sub radZenNen_Click(sender As Object, e As RoutedEventArgs) Handles radZenNen.Click
        IsShoriNendo = ENM_NENDO_KBN.ZenNen
        Call SetDataBinding()
    End Sub

    Private Sub radZenZenNen_Click(sender As Object, e As RoutedEventArgs) Handles radZenZenNen.Click
        IsShoriNendo = ENM_NENDO_KBN.ZenZenNen
        Call SetDataBinding()
    End Sub

    ''' <summary>
    ''' GRIDデータ項目
    ''' </summary>
    Private Class GridDataItems : Implements INotifyPropertyChanged
        Public Property YmDsp As String
        Public Property PayDayDsp As String
        Public Property FirstDayDsp As String
        Public Property LastDayDsp As String
        Public Property Ym As Integer
        Public Property PayDay As Integer
        Public Property FirstDay As Integer
        Public Property LastDay As Integer
        Public Property ShoriMonth As Integer

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Class
