' Shows a dialog in which the user picks a processing month for one company, listing rows from
' SF010 joined to SF001 in an Infragistics grid. The constructor stores the company, month and
' kind, works out the year band from the month number, checks the matching radio buttons and runs
' the first query. Once the window has rendered, the row for the passed month is made active.
' Radio clicks change the kind or year and run the query again. OK or a double-click copies the
' active row into the Is* result properties and sets DialogResult for the caller.
Option Strict Off
Option Explicit On

Imports CKYBASELIBRARY.CkyFunc
Imports COMLIBRARY.CommonDataAccess

Partial Public Class CkyGetYm

    Public Enum ENM_NENDO_KBN
        HonNen = 1
        ZenNen = 2
        ZenZenNen = 3
    End Enum
    Public Enum ENM_SHORI_KBN
        Kyuyo = 1           ''給与
        Shoyo = 2           ''賞与
        ShoriAll = 3        ''すべて
    End Enum

    ''' <summary>
    ''' One grid row. The integer properties hold raw values read from the database and the Dsp
    ''' properties hold their formatted text. SetGridDataValue and SelectRecord read cells by these
    ''' property names (Ym, FirstDay, LastDay, PayDay, YmDsp), so renaming them breaks those
    ''' lookups.
    ''' </summary>
    Private Class GridDataItems
        Implements System.ComponentModel.INotifyPropertyChanged

        ''ｸﾞﾘｯドﾃﾞｰﾀ項目
        Public Property YmDsp2() As String
        Public Property PayDayDsp() As String
        Public Property FirstDayDsp() As String
        Public Property LastDayDsp() As String
        Public Property YmDsp() As String
        Public Property Ym() As Integer
        Public Property PayDay() As Integer             '' 支給年月日
        Public Property FirstDay() As Integer
        Public Property LastDay() As Integer

        Public Event PropertyChanged _
                As System.ComponentModel.PropertyChangedEventHandler _
                Implements _
                System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    End Class
    ''' <summary>
    ''' IsCompCd, IsShoriMonth and IsShoriKbn come from the constructor. IsShoriNendo is derived
    ''' from the month and changed by the year radios. IsYm, IsFirstDay, IsLastDay, IsDspYm and
    ''' IsPayDay are set only when SetGridDataValue finds an active row.
    ''' </summary>
    Public Property IsCompCd As Integer
    Public Property IsShoriMonth As Integer
    Public Property IsShoriKbn As Integer
    Public Property IsShoriNendo As Integer
    Public Property IsYm As Integer
    Public Property IsFirstDay As Integer
    Public Property IsLastDay As Integer
    Public Property IsDspYm As String
    Public Property IsPayDay As Integer
    ''' <summary>
    ''' Shared, so every instance uses one connection object, and each new dialog replaces it before
    ''' its first query.
    ''' </summary>
    Friend Shared f_clsConKyu As COMLIBRARY.DataConnection

    ''' <summary>
    ''' ShoriKbn defaults to SHORI_ALL when the caller leaves it out.
    ''' </summary>
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer, Optional ByVal ShoriKbn As Integer = CKYBASELIBRARY.CkyConst.SHORI_ALL)
        InitializeComponent()
        '1.DBアクセスクラスの生成
        f_clsConKyu = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringKyu)

        Try

            With Me
                IsShoriKbn = ShoriKbn
                IsCompCd = CompCd
                IsShoriMonth = ShoriMonth
                ' A kind of 0 is treated as SHORI_ALL. With SHORI_ALL the kind radio panel stays
                ' visible. Any other kind hides that panel and puts the kind in the title, so the
                ' user cannot switch it.
                If IsShoriKbn = 0 Then
                    IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_ALL
                ElseIf IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_ALL Then
                Else
                    .docShori.Visibility = Windows.Visibility.Collapsed
                    If IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_KYUYO Then
                        xtxtTitle.Content = "処理対象年月を選択してください（給与）"
                    Else
                        xtxtTitle.Content = "処理対象年月を選択してください（賞与）"
                    End If
                End If

                ' Month numbers fall into bands of 20. 1–20 is the current year, 21–40 the
                ' previous year and anything above 40 two years back. For example, 35 gives
                ' ZENNEN. Values of 0 or below fall into HONNEN.
                If IsShoriMonth <= 20 Then
                    IsShoriNendo = CKYBASELIBRARY.CkyConst.HONNEN
                ElseIf IsShoriMonth >= 21 And IsShoriMonth <= 20 * 2 Then
                    IsShoriNendo = CKYBASELIBRARY.CkyConst.ZENNEN
                Else
                    IsShoriNendo = CKYBASELIBRARY.CkyConst.ZENZENNEN
                End If

                'ラジオボタン表示
                Call CKRBASELIBRARY.CkrFunc.IsCheckedEnumValue(Me.docNendo, GetType(ENM_NENDO_KBN), Me.IsShoriNendo)
                Call CKRBASELIBRARY.CkrFunc.IsCheckedEnumValue(Me.docShori, GetType(ENM_SHORI_KBN), Me.IsShoriKbn)

                'データバインディング
                SetDataBinding()
            End With
        Catch ex As Exception
            ' An error is shown and construction goes on, so the double-click handler below is
            ' still attached.
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try

        AddHandler xdgdDialog.MouseDoubleClick, AddressOf XdgdDialog_MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Runs after the content has rendered, making the row for IsShoriMonth active.
    ''' </summary>
    Private Sub CkrGetYm_ContentRendered(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Try
            ''レコードを選択する
            Call SelectRecord()

        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")

        End Try
    End Sub

    Private Sub CkrSelectDialogButton_OnOkClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        Try
            Call SetGridDataValue()

        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")

        End Try
    End Sub

    ''' <summary>
    ''' A double-click on a row does what OK does.
    ''' </summary>
    Private Sub XdgdDialog_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' MouseButtonEventArgs derives from RoutedEventArgs, so the mouse arguments can be passed
        ' straight through.
        Call CkrSelectDialogButton_OnOkClick(sender, e)
    End Sub

    Private Sub CkrSelectDialogButton_OnCancelClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            Me.DialogResult = False

        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")

        End Try
    End Sub

    Private Sub SetGridDataValue()

        ' With no active record, DialogResult is set to False, which closes the dialog as Cancel
        ' does. Empty cells convert to 0 or to an empty string.
        Dim dr As Infragistics.Windows.DataPresenter.DataRecord = Me.xdgdDialog.ActiveRecord
        If IsNothing(dr) = False Then
            IsYm = CKRBASELIBRARY.CkrFunc.CnvCInt(dr.Cells("Ym").Value, 0)
            IsFirstDay = CKRBASELIBRARY.CkrFunc.CnvCInt(dr.Cells("FirstDay").Value, 0)
            IsLastDay = CKRBASELIBRARY.CkrFunc.CnvCInt(dr.Cells("LastDay").Value, 0)
            IsPayDay = CKRBASELIBRARY.CkrFunc.CnvCInt(dr.Cells("PayDay").Value, 0)
            IsDspYm = CKRBASELIBRARY.CkrFunc.CnvCStr(dr.Cells("YmDsp").Value, "")
            Me.DialogResult = True
        Else
            Me.DialogResult = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the WHERE range from kind and year, fills the grid and returns False, with the grid
    ''' cleared, when the query returns no rows. The connection is opened and closed within this
    ''' call.
    ''' </summary>
    Private Function SetDataBinding() As Boolean

        ''処理月数
        Dim sbSelect As New System.Text.StringBuilder()
        Dim strWhere As String = ""
        Dim nShoriMonth As Integer
        Dim PayDayCol As String
        Dim ymd As CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY

        Dim lstGridDataitems As New System.Collections.ObjectModel.ObservableCollection(Of GridDataItems)

        Select Case IsShoriKbn

            ' Bonus rows are months 14–18 inside each band of 20, shifted by 20 for each year
            ' back: 34–38, then 54–58.
            Case CKYBASELIBRARY.CkyConst.SHORI_SHOYO
                Select Case IsShoriNendo
                    Case CKYBASELIBRARY.CkyConst.ZENNEN
                        strWhere = "処理月数 BETWEEN 34 AND 38 "
                    Case CKYBASELIBRARY.CkyConst.ZENZENNEN
                        strWhere = "処理月数 BETWEEN 54 AND 58 "
                    Case Else
                        strWhere = "処理月数 BETWEEN 14 AND 18 "
                End Select

            ' All kinds: 1–19 for the current year, and 21–38 or 41–58 for the earlier years.
            Case CKYBASELIBRARY.CkyConst.SHORI_ALL
                Select Case IsShoriNendo
                    Case CKYBASELIBRARY.CkyConst.ZENNEN
                        strWhere = "処理月数 BETWEEN 21 AND 38"
                    Case CKYBASELIBRARY.CkyConst.ZENZENNEN
                        strWhere = "処理月数 BETWEEN 41 AND 58"
                    Case Else
                        strWhere = "処理月数 BETWEEN 1 AND 19"
                End Select

            ' Covers SHORI_KYUYO and any other kind. The current year takes 1–13 plus 19, and the
            ' earlier years take 21–33 or 41–53.
            Case Else
                Select Case IsShoriNendo
                    Case CKYBASELIBRARY.CkyConst.ZENNEN
                        strWhere = "処理月数 BETWEEN 21 AND 33 "
                    Case CKYBASELIBRARY.CkyConst.ZENZENNEN
                        strWhere = "処理月数 BETWEEN 41 AND 53 "
                    Case Else
                        strWhere = "(処理月数 BETWEEN 1 AND 13) OR 処理月数 = 19 "

                End Select
        End Select

        ''SQL作成
        With sbSelect
            .AppendLine("SELECT")
            .AppendLine("処理月数")
            .AppendLine(",作業日報期間開始")
            .AppendLine(",作業日報期間終了")
            .AppendLine(",SF001.*")
            .AppendLine("FROM SF010")
            .AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")
            ' The filter is wrapped in parentheses so that the OR in the current-year salary
            ' clause stays joined to the company condition. Both values are inserted as text, not
            ' as parameters.
            .AppendFormat(" WHERE SF010.会社コード={0} AND ({1})", IsCompCd, strWhere)
            .AppendLine("ORDER BY 処理月数")
        End With

        ' Finally closes the connection even when reading throws or the early Return False is
        ' taken.
        Try
            ''Connectionオープン
            f_clsConKyu.Open()
            ''SQL実施
            Using myReader As SqlClient.SqlDataReader = f_clsConKyu.ExecuteReader(sbSelect.ToString())
                If myReader.HasRows Then
                    ''データが無ければ終わり
                    While myReader.Read()
                        ' The pay-day column name depends on the row. Months 20, 40 and 60 read
                        ' 空きN, and every other month reads 支給年月日N. For example, month 5 reads
                        ' 支給年月日5.
                        nShoriMonth = CKRBASELIBRARY.CkrFunc.CnvCInt(myReader("処理月数"), 0) ''処理月数取得
                        Select Case nShoriMonth
                            Case 20, 40, 60
                                PayDayCol = String.Format("空き{0}", nShoriMonth)

                            Case Else
                                PayDayCol = String.Format("支給年月日{0}", nShoriMonth)

                        End Select
                        ' グリッドに追加
                        Dim gdd As New GridDataItems With {
                            .Ym = nShoriMonth,
                            .PayDay = CKRBASELIBRARY.CkrFunc.CnvCInt(myReader(PayDayCol), 0),
                            .FirstDay = CKRBASELIBRARY.CkrFunc.CnvCInt(myReader("作業日報期間開始"), 0),
                            .LastDay = CKRBASELIBRARY.CkrFunc.CnvCInt(myReader("作業日報期間終了"), 0)
                        }
                        ' This text is what SetGridDataValue returns to the caller in IsDspYm.
                        gdd.YmDsp = CKRBASELIBRARY.CkrCmnFunc.GetKyuyoShoriYM(False, nShoriMonth, CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE.YM_GENGO)
                        ' Cases are tested top to bottom, so each "Is <" only catches what earlier
                        ' cases missed. For example, 19 skips 14 To 18 and 20 and lands in Is <
                        ' 34, giving YMDkk2. 36 gives YMDsho2 and 45 gives YMDkk3. A month that
                        ' matches no case, such as 59, keeps ymd from the previous row, because
                        ' ymd is declared outside the loop.
                        Select Case nShoriMonth
                            Case Is < 14
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDkk1 '給与一般
                            Case 14 To 18
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDsho1 '賞与一般
                            Case 20
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDzen '前年度

                            Case Is < 34
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDkk2 '給与一般
                            Case 34 To 38
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDsho2 '賞与一般
                            Case 40
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDZzen '前々年度

                            Case Is < 54
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDkk3 '給与一般
                            Case 54 To 58
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDsho3 '賞与一般
                            Case 60
                                ymd = CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.YMDZZzen '前々々年度
                        End Select
                        gdd.YmDsp2 = CKRBASELIBRARY.CkrCmnFunc.MakeShoriYmStringKy(nShoriMonth, CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE.YM_GENGO, ymd)
                        ' Rows 20, 40 and 60 show blank dates. All other rows format the three
                        ' stored integers.
                        Select Case nShoriMonth
                            Case 20, 40, 60 '前年度、前々、々年度
                                gdd.PayDayDsp = ""
                                gdd.FirstDayDsp = ""
                                gdd.LastDayDsp = ""
                            Case Else
                                gdd.PayDayDsp = CKRBASELIBRARY.CkrCmnFunc.MakeShoriYmdStringKy(gdd.PayDay)
                                gdd.FirstDayDsp = CKRBASELIBRARY.CkrCmnFunc.MakeShoriYmdStringKy(gdd.FirstDay)
                                gdd.LastDayDsp = CKRBASELIBRARY.CkrCmnFunc.MakeShoriYmdStringKy(gdd.LastDay)
                        End Select


                        lstGridDataitems.Add(gdd)
                    End While

                    ' グリッドのデータソースに設定
                    Me.xdgdDialog.DataSource = lstGridDataitems
                Else
                    ''レコードデータとクリア
                    Me.xdgdDialog.DataSource = Nothing
                    Return False
                End If

            End Using

        Finally
            ''Connectionクローズ
            f_clsConKyu.Close()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Searches the grid in order for the first record whose Ym equals IsShoriMonth. It makes that
    ''' record active and scrolls to the last record, then back to the active one. If there is no
    ''' match, or the month is 0 or below, it runs RecordFirstDisplayed instead.
    ''' </summary>
    Private Sub SelectRecord()
        If Me.IsShoriMonth > 0 Then
            Dim flg As Boolean = False
            For idx As Integer = 0 To Me.xdgdDialog.Records.Count - 1
                ' The cast expects every top-level record to be a DataRecord.
                If CKRBASELIBRARY.CkrFunc.CnvCInt(CType(Me.xdgdDialog.Records.Item(idx), Infragistics.Windows.DataPresenter.DataRecord).Cells("Ym").Value, 0).Equals(Me.IsShoriMonth) Then
                    ''選択した処理月数の行にチェック
                    Me.xdgdDialog.ActiveRecord = Me.xdgdDialog.Records.Item(idx)
                    Me.xdgdDialog.Records.Item(idx).IsActive = True
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.Records.Item(Me.xdgdDialog.Records.Count - 1))
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.ActiveRecord)
                    flg = True
                    Exit For
                End If
            Next idx
            If flg = False Then
                Me.xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
            End If
        Else
            Me.xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
        End If
    End Sub


    ''' <summary>
    ''' Each year radio changes only IsShoriNendo and runs the query again, keeping the current
    ''' kind. SelectRecord is not called here, so the match by IsShoriMonth is not redone after the
    ''' rebind.
    ''' </summary>
    Private Sub radHonNen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radHonNen.Click
        ' 本年
        Me.IsShoriNendo = CKYBASELIBRARY.CkyConst.HONNEN
        Call SetDataBinding()

    End Sub

    Private Sub radZenNen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radZenNen.Click
        ' 前年
        Me.IsShoriNendo = CKYBASELIBRARY.CkyConst.ZENNEN
        Call SetDataBinding()
    End Sub

    Private Sub radZenZenNen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radZenZenNen.Click
        ' 前々年
        Me.IsShoriNendo = CKYBASELIBRARY.CkyConst.ZENZENNEN
        Call SetDataBinding()

    End Sub

    ''' <summary>
    ''' Each kind radio changes only IsShoriKbn and runs the query again, keeping the current year.
    ''' These handlers set the kind directly, so the 0-to-SHORI_ALL mapping in the constructor does
    ''' not apply.
    ''' </summary>
    Private Sub radKyuyo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radKyuyo.Click
        ' 給与
        Me.IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_KYUYO
        Call SetDataBinding()
    End Sub

    Private Sub radShoyo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radShoyo.Click
        ' 賞与
        Me.IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_SHOYO
        Call SetDataBinding()
    End Sub

    Private Sub radShoriAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radShoriAll.Click
        ' すべて
        Me.IsShoriKbn = CKYBASELIBRARY.CkyConst.SHORI_ALL
        Call SetDataBinding()
    End Sub

End Class
