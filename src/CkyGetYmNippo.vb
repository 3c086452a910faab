' A selection dialog that lists a company's payroll processing months from SF010 joined to SF001,
' each with its pay date and work-report period. The user picks one, and the chosen month and
' dates are handed back through the Is* properties. The constructor loads the grid through
' SetDataBinding. ContentRendered then calls SelectRecord to activate the row for IsShoriMonth. OK
' and double-click call SetGridDataValue(0), and the re-create button calls SetGridDataValue(1);
' both may open CkySetNewYm, after which the grid is reloaded and reselected. Every query goes
' through the shared connection f_clsConKyu, which each new instance replaces.
Imports System.Windows
Imports CKRBASELIBRARY

Partial Public Class CkyGetYmNippo
    Inherits Window

    '''-------------------------------------------------------------------------
    ''' <summary>
    '''     年度区分 定数 </summary>
    ''' <remarks>
    ''' <para>  給与賞与の実行モード </para>
    '''</remarks>
    '''-------------------------------------------------------------------------
    Enum ENM_NENDO_KBN
        ''' <summary>
        ''' Of these values, only HonNen is used here: the constructor stores it in IsShoriNendo.
        ''' </summary>
        HonNen = 1
        ZenNen = 2
        ZenZenNen = 3
    End Enum


    '''-------------------------------------------------------------------------
    ''' <summary>
    '''     処理区分 定数 </summary>
    ''' <remarks>
    ''' <para>  給与賞与の状態チェック種別 </para>
    '''</remarks>
    '''-------------------------------------------------------------------------
    Enum ENM_SHORI_KBN
        ''' <summary>
        ''' ShoriAll (3) is the constructor's default for ShoriKbn, which is kept in IsShoriKbn.
        ''' </summary>
        Kyuyo = 1       ' 給与処理 
        Shoyo = 2       ' 賞与処理 
        ShoriAll = 3
    End Enum

    '-- プロパティ --
    Public Property IsCompCd As Integer
    ''' <summary>
    ''' This is the month number whose row SelectRecord activates; a value of 0 or less makes it
    ''' jump to the first displayed record instead.
    ''' </summary>
    Public Property IsShoriMonth As Integer
    Public Property IsShoriKbn As Integer
    Public Property IsShoriNendo As Integer
    '-- 20200317
    Public Property IsYm As Integer
    Public Property IsFirstDay As Integer
    Public Property IsLastDay As Integer
    Public Property IsDspYm As String
    Public Property IsPayDay As Integer


    '''-------------------------------------------------------------------------
    ''' <summary>
    ''' 年月変更確認メッセージ</summary>
    ''' <remarks>
    ''' <para>  メッセージ</para>
    '''</remarks>
    '''-------------------------------------------------------------------------
    Public Const KYS_MSG_TUKISU13 As String = "●この処理テーブルは13月目のエリアです｡" & vbCrLf & vbCrLf _
                  & "　年末調整のサイクル等が変更された場合等に" & vbCrLf _
                  & "　年１３回給与支給する時のみ使用されるエリアです。" & vbCrLf & vbCrLf _
                  & "※この場所で翌年度の給与計算はしないで下さい｡" & vbCrLf & vbCrLf _
                  & "　この場所で計算された給与は本年度の年末調整累計額に" & vbCrLf _
                  & "　加算されます｡ " & vbCrLf & vbCrLf _
                  & "　この処理テーブルを使用しますか？"

    ''' <summary>
    ''' Because the field is Shared, every instance uses the same connection and each constructor
    ''' overwrites it. It is also passed into CkySetNewYm.
    ''' </summary>
    Friend Shared f_clsConKyu As COMLIBRARY.DataConnection

    '---------------------------
    '画面クラスコンストラクタ
    '---------------------------
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer, Optional ShoriKbn As Integer = ENM_SHORI_KBN.ShoriAll)

        InitializeComponent()

        ' The connection is created outside the Try, so a failure here escapes the constructor
        ' rather than being shown as a message.
        f_clsConKyu = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringKyu)

        Try
            IsShoriKbn = ShoriKbn
            IsCompCd = CompCd
            IsShoriMonth = ShoriMonth
            xtxtTitle.Content = "処理対象年月を選択してください"
            IsShoriNendo = ENM_NENDO_KBN.HonNen
            ' Only the grid data is loaded here; activating the row for IsShoriMonth waits for the
            ' ContentRendered handler.
            SetDataBinding()
        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
        End Try

        ' The handler is attached after the Try, so double-click is wired even when loading the
        ' grid failed.
        AddHandler xdgdDialog.MouseDoubleClick, AddressOf XdgdDialog_MouseDoubleClick
    End Sub

#Region "画面の動作"
    '---------------------------
    '画面表示後動作
    '---------------------------
    Private Sub CkrGetYm_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Call SelectRecord()
        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub

    '---------------------------
    'OKボタンクリック時
    '---------------------------
    Private Sub CkrSelectDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        Try
            ' Passing 0 marks a normal selection: an already processed row writes its month into
            ' SF001 and closes the dialog with True.
            Call SetGridDataValue(0)
        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub

    '---------------------------
    'グリッドダブルクリック時（OKボタンと同じ）
    '---------------------------
    Private Sub XdgdDialog_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' Double-click goes through the OK handler, so it gets the same 13th-month confirmation
        ' and the same SF001 update.
        Call CkrSelectDialogButton_OnOkClick(sender, e)
    End Sub

    '---------------------------
    'キャンセルボタンクリック時
    '---------------------------
    Private Sub CkrSelectDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            DialogResult = False
        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub
#End Region

    '再作成ボタンクリック時
    Private Sub BtnHenshu_Click(sender As Object, e As RoutedEventArgs) Handles btnHenshu.Click
        Try
            ' Passing 1 marks re-create: a processed row opens CkySetNewYm instead of updating
            ' SF001, and the dialog closes with False even when that dialog succeeds.
            Call SetGridDataValue(1)
        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
        End Try
    End Sub


#Region "ユーザー関数"
    '-----------------------------------------------------------------------------
    '機能　  :データグリッドのデータ値をセットする
    '
    '返り値　:なし
    '
    '機能説明:クリックされた行列からデータ値をセット
    '
    '備考　  :なし
    '-----------------------------------------------------------------------------
    Private Sub SetGridDataValue(ByVal intKbn As Integer)
        Dim cri As String
        Dim DataRecord As Infragistics.Windows.DataPresenter.DataRecord = xdgdDialog.ActiveRecord

        If IsNothing(DataRecord) = False Then
            ' The empty Then branch means nothing is taken when the row is month 13, is still 未処理,
            ' and the user answers No; the dialog simply stays open. A 未処理 row 13 only exists when
            ' the highest month loaded was 12.
            If (CkrFunc.CnvCInt(DataRecord.Cells("Ym").Value) = 13 _
            AndAlso CkrFunc.CnvCStr(DataRecord.Cells("YmDsp").Value) = "未処理" _
            AndAlso CkrMessage.IsShowMessageYesNo(KYS_MSG_TUKISU13) = False) Then
            Else
                'データチェックなしの場合共通変数に対象年月を代入
                IsYm = CkrFunc.CnvCInt(DataRecord.Cells("Ym").Value)
                IsFirstDay = CkrFunc.CnvCInt(DataRecord.Cells("FirstDay").Value)
                IsLastDay = CkrFunc.CnvCInt(DataRecord.Cells("LastDay").Value)
                IsPayDay = CkrFunc.CnvCInt(DataRecord.Cells("PayDay").Value)
                IsDspYm = CkrFunc.CnvCStr(DataRecord.Cells("YmDsp").Value)
                ' Both texts belong only to placeholder rows added by SetDataBinding, whose dates
                ' are all 0. Such rows therefore always go to CkySetNewYm to get real dates,
                ' whatever intKbn is. If that dialog is cancelled, this window stays open.
                If IsDspYm = "未処理" OrElse IsDspYm = "翌年用" Then
                    Dim dlgDialog As New CkySetNewYm(f_clsConKyu, IsCompCd, IsYm)
                    If dlgDialog.ShowDialog = True Then
                        IsFirstDay = dlgDialog.p_intNipoSYmd
                        IsLastDay = dlgDialog.p_intNipoEYmd
                        IsPayDay = dlgDialog.p_intShikyuYmd
                        ' The display text is rebuilt from IsYm because the placeholder row's text
                        ' is just 未処理 or 翌年用.
                        IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, IsYm)
                        Me.DialogResult = True
                    End If
                ElseIf intKbn = 0 Then '再作成ではない場合
                    'SELECTされた年月をSF001に更新(再作成時は行わない)
                    cri = String.Format("UPDATE SF001 SET 現在処理月 = {0} WHERE 会社コード={1} ", IsYm, IsCompCd)
                    f_clsConKyu.ExecuteNonQuery(cri)
                    Me.DialogResult = True
                Else
                    Dim dlgDialog As New CkySetNewYm(f_clsConKyu, IsCompCd, IsYm)
                    If dlgDialog.ShowDialog = True Then
                        IsFirstDay = dlgDialog.p_intNipoSYmd
                        IsLastDay = dlgDialog.p_intNipoEYmd
                        IsPayDay = dlgDialog.p_intShikyuYmd
                        IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, IsYm)
                        Me.DialogResult = False
                    End If


                End If

                ' This reload runs on every branch, including after DialogResult is set.
                ' SelectRecord reselects by IsShoriMonth, not IsYm, so the highlight returns to
                ' the month the dialog opened with.
                Call SetDataBinding()
                Call SelectRecord()
            End If
        Else
            ' With no active row, both OK and re-create close the dialog with False.
            Me.DialogResult = False
        End If
    End Sub

    ''' <summary>
    ''' This is the row model bound to the grid. Ym, PayDay, FirstDay and LastDay hold the raw
    ''' integer values, and the *Dsp properties hold the text shown. SetGridDataValue reads the
    ''' cells Ym, YmDsp, FirstDay, LastDay and PayDay by name.
    ''' </summary>
    Private Class GridDataItems
        Implements System.ComponentModel.INotifyPropertyChanged

        Public Sub New()
        End Sub

        Public Property YmDsp() As String

        Public Property PayDayDsp() As String

        Public Property FirstDayDsp() As String

        Public Property LastDayDsp() As String

        Public Property YmDsp2() As String

        Public Property Ym() As Integer

        Public Property PayDay() As Integer

        Public Property FirstDay() As Integer

        Public Property LastDay() As Integer

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    End Class

    ''' <summary>
    ''' This function builds the row collection and assigns it to the grid. It always returns True.
    ''' An exception passes to the caller's Try block after the Finally has disposed the reader and
    ''' closed the connection.
    ''' </summary>
    Private Function SetDataBinding() As Boolean
        'グリッドにデータをセット
        Dim objdrReader As SqlClient.SqlDataReader = Nothing
        Dim cmd As New System.Text.StringBuilder

        '-----　変数の宣言　-----
        '-- DB --
        Dim where As String = ""

        '-- グリッド用 --
        Dim strWorkPayDay As String
        Dim intShoriMonth As Integer
        Dim enmMode As CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY

        Dim obj As New System.Collections.ObjectModel.ObservableCollection(Of GridDataItems)
        Try
            '-- DB
            where = "(処理月数 BETWEEN 1 AND 13) OR 処理月数 = 19 "

            cmd.AppendLine("SELECT")
            cmd.AppendLine("処理月数")
            cmd.AppendLine(",作業日報期間開始")
            cmd.AppendLine(",作業日報期間終了")
            ' SF001.* supplies the per-month pay-date columns, which are looked up by their built
            ' name further down.
            cmd.AppendLine(",SF001.*")
            cmd.AppendLine("FROM SF010")
            cmd.AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")
            ' The extra parentheses around the filter keep its OR inside the company condition.
            ' Without them, month-19 rows of every company would be returned. AppendFormat adds no
            ' line break, so ORDER BY follows the closing parenthesis directly.
            cmd.AppendFormat(" WHERE SF010.会社コード={0} AND ({1})", IsCompCd, where)
            cmd.AppendLine("ORDER BY 処理月数")

            f_clsConKyu.Open()
            objdrReader = f_clsConKyu.ExecuteReader(cmd.ToString)

            'DBから情報取得
            If objdrReader.HasRows = True Then
                While objdrReader.Read

                    intShoriMonth = CkrFunc.CnvCInt(objdrReader("処理月数"))
                    ' The column name is derived from the month: for example, month 5 reads
                    ' 支給年月日5, while 20, 40 and 60 would read 空き20, 空き40 and 空き60.
                    Select Case intShoriMonth
                        Case 20, 40, 60
                            strWorkPayDay = String.Format("空き{0}", intShoriMonth)
                        Case Else
                            strWorkPayDay = String.Format("支給年月日{0}", intShoriMonth)
                    End Select

                    Dim NewItem As New GridDataItems With {
                                        .Ym = intShoriMonth,
                                        .PayDay = CkrFunc.CnvCInt(objdrReader(strWorkPayDay)),
                                        .FirstDay = CkrFunc.CnvCInt(objdrReader("作業日報期間開始")),
                                        .LastDay = CkrFunc.CnvCInt(objdrReader("作業日報期間終了"))
                                        }
                    NewItem.YmDsp2 = CkrCmnFunc.GetKyuyoShoriYM(False, intShoriMonth)
                    'モードの取得
                    Select Case intShoriMonth
                        ' Case order matters because the first match wins. For example, 13 gives
                        ' Normal and 19 gives Yoteichu, while Is < 34 only catches values from 21
                        ' to 33 because smaller values were matched earlier.
                        Case Is < 14
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Normal
                        Case 14 To 18
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Daikou
                        Case 19
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Yoteichu
                        Case 20
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Nen
                        Case Is < 34
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo
                        Case 34 To 38
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo_Daikou
                        Case 40
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo_Nen
                        Case Is < 54
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei
                        Case 54 To 58
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei_Daikou
                        Case 60
                            enmMode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei_Nen
                    End Select
                    ' YmDsp is the text SetGridDataValue compares against 未処理 and 翌年用; for
                    ' database rows it comes from MakeShoriYmStringKy.
                    NewItem.YmDsp = CkrCmnFunc.MakeShoriYmStringKy(intShoriMonth, False, enmMode)
                    Select Case intShoriMonth
                        Case 20, 40, 60
                            ' Months 20, 40 and 60 show no date text at all.
                            NewItem.PayDayDsp = ""
                            NewItem.FirstDayDsp = ""
                            NewItem.LastDayDsp = ""
                        Case Else
                            NewItem.PayDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(NewItem.PayDay)
                            NewItem.FirstDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(NewItem.FirstDay)
                            NewItem.LastDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(NewItem.LastDay)
                    End Select

                    obj.Add(NewItem)
                End While
                '13月未満なら次月の未処理データを追加
                If intShoriMonth < 13 Then
                    ' Runs exactly once, for intShoriMonth + 1.
                    For j As Integer = intShoriMonth + 1 To intShoriMonth + 1
                        ' This is reached only when the last row read is under 13; because of the
                        ' ORDER BY, that row has the highest 処理月数. For example, rows 1 to 5
                        ' produce a 未処理 row for month 6, followed by a 翌年用 row for month 19. If a
                        ' month-19 row exists, it is read last, so neither extra row is added.
                        Dim NewItem As New GridDataItems With {
                                            .Ym = j,
                                            .PayDay = 0,
                                            .FirstDay = 0,
                                            .LastDay = 0
                                            }
                        NewItem.YmDsp = "未処理"
                        NewItem.PayDayDsp = ""
                        NewItem.FirstDayDsp = ""
                        NewItem.LastDayDsp = ""
                        NewItem.YmDsp2 = "未処理"

                        obj.Add(NewItem)
                    Next
                    '翌年用行を追加
                    For k As Integer = 19 To 19
                        ' The 翌年用 row always has Ym 19, and SetGridDataValue handles it the same
                        ' way as 未処理.
                        Dim NewItem As New GridDataItems With {
                                            .Ym = k,
                                            .PayDay = 0,
                                            .FirstDay = 0,
                                            .LastDay = 0
                                            }
                        NewItem.YmDsp = "翌年用"
                        NewItem.PayDayDsp = ""
                        NewItem.FirstDayDsp = ""
                        NewItem.LastDayDsp = ""
                        NewItem.YmDsp2 = "翌年用"

                        obj.Add(NewItem)
                    Next

                End If

                xdgdDialog.DataSource = obj
            Else
                For j As Integer = 1 To 1
                    ' When the company has no SF010 rows, the grid gets a single 未処理 row for month
                    ' 1, so picking it opens CkySetNewYm.
                    Dim NewItem As New GridDataItems With {
                                        .Ym = j,
                                        .PayDay = 0,
                                        .FirstDay = 0,
                                        .LastDay = 0
                                        }
                    NewItem.YmDsp = "未処理"
                    NewItem.PayDayDsp = ""
                    NewItem.FirstDayDsp = ""
                    NewItem.LastDayDsp = ""
                    NewItem.YmDsp2 = "未処理"

                    obj.Add(NewItem)
                Next
                xdgdDialog.DataSource = obj
            End If
        Finally
            ' Open is inside the Try, so this cleanup and Close run even when opening or reading
            ' fails.
            If objdrReader IsNot Nothing Then
                objdrReader.Dispose()
            End If
            f_clsConKyu.Close()
        End Try

        Return True
    End Function


    ''' <summary>
    ''' レコードを選択する処理
    ''' </summary>
    Private Sub SelectRecord()
        Dim i As Integer
        If IsShoriMonth > 0 Then
            Dim SetFLG As Boolean = False
            For i = 0 To xdgdDialog.Records.Count - 1
                ' A Ym cell that cannot be converted counts as 0, which never matches because
                ' IsShoriMonth is positive in this branch.
                If CkrFunc.CnvCInt(CType(xdgdDialog.Records.Item(i), Infragistics.Windows.DataPresenter.DataRecord).Cells("Ym").Value, 0).Equals(IsShoriMonth) Then
                    xdgdDialog.ActiveRecord = xdgdDialog.Records(i)
                    xdgdDialog.Records(i).IsActive = True
                    ' The grid is scrolled to the last record first and then back to the active
                    ' one.
                    xdgdDialog.BringRecordIntoView(xdgdDialog.Records(xdgdDialog.Records.Count - 1))
                    xdgdDialog.BringRecordIntoView(xdgdDialog.ActiveRecord)
                    SetFLG = True
                    Exit For
                End If
            Next
            If SetFLG = False Then
                ' When no row carries IsShoriMonth, for example after an empty load, the grid
                ' falls back to its first displayed record.
                xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
            End If
        Else
            xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
        End If
    End Sub

#End Region

End Class
