' Shows a dialog that lists the pay-processing periods of one company, so the user can pick the
' period to work on. The constructor picks a year tab from the incoming period code and fills the
' grid. ContentRendered then preselects that period's row. The grid is rebuilt whenever the year
' changes or the edit button finishes. OK or a double-click copies the chosen row into the public
' Is* properties and sets DialogResult. Rows shown as "未処理" open CkySetNewYm so their dates are
' entered first, and a row that is already processed writes its code back to SF001 as the
' company's current period.
Imports CKYBASELIBRARY
Imports CKRBASELIBRARY
Imports System.Windows
Imports CKRCOMCONTROL
Imports COMLIBRARY
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Partial Public Class CkyGetYmKeisan
    Inherits Window


    ''' <summary>
    ''' Year tab, set by the radio buttons. SetDataBinding turns it into a period-code range: HonNen
    ''' covers codes up to 20, ZenNen covers 21 to 40, and ZenZenNen covers anything above.
    ''' </summary>
    Public Enum ENM_NENDO_KBN As Integer
        HonNen = 1
        ZenNen = 2
        ZenZenNen = 3
    End Enum

    Private _IsCompCd As Integer

    ''' <summary>
    ''' Company code. It filters SF010 in the grid query, and it is the key of the UPDATE on SF001
    ''' when a processed period is chosen.
    ''' </summary>
    Public Property IsCompCd() As Integer
        Get
            Return _IsCompCd
        End Get
        Set(ByVal value As Integer)
            _IsCompCd = value
        End Set
    End Property

    Private _IsShoriMonth As Integer

    ''' <summary>
    ''' Period code. On input it picks the initial year tab and the row to preselect. After a
    ''' selection it holds the chosen row's code, or, in the edit path, the code returned by
    ''' CkySetNewYm.
    ''' </summary>
    Public Property IsShoriMonth() As Integer
        Get
            Return _IsShoriMonth
        End Get
        Set(ByVal value As Integer)
            _IsShoriMonth = value
        End Set
    End Property

    Private _IsShoriKbn As Integer

    ''' <summary>
    ''' Pay kind taken from ENM_SHORI_KBN. The constructor turns 0 into ShoriAll. Any value other
    ''' than Shoyo and ShoriAll is filtered like Kyuyo in SetDataBinding.
    ''' </summary>
    Public Property IsShoriKbn() As Integer
        Get
            Return _IsShoriKbn
        End Get
        Set(ByVal value As Integer)
            _IsShoriKbn = value
        End Set
    End Property


    Private _IsShoriNendo As Integer

    ''' <summary>
    ''' Current year tab. Changing it only takes effect when SetDataBinding runs again.
    ''' </summary>
    Public Property IsShoriNendo() As Integer
        Get
            Return _IsShoriNendo
        End Get
        Set(ByVal value As Integer)
            _IsShoriNendo = value
        End Set
    End Property

    Private _IsYm As Integer

    ''' <summary>
    ''' Stored year-month value of the chosen period. It is read from the row's Ym cell, or from
    ''' CkySetNewYm when that dialog supplies new values.
    ''' </summary>
    Public Property IsYm() As Integer
        Get
            Return _IsYm
        End Get
        Set(ByVal value As Integer)
            _IsYm = value
        End Set
    End Property

    Private _IsFirstDay As Integer

    ''' <summary>
    ''' Start date of the chosen period's work-report span. It is 0 when a "未処理" placeholder row is
    ''' chosen and CkySetNewYm is then cancelled.
    ''' </summary>
    Public Property IsFirstDay() As Integer
        Get
            Return _IsFirstDay
        End Get
        Set(ByVal value As Integer)
            _IsFirstDay = value
        End Set
    End Property

    Private _IsLastDay As Integer

    Public Property IsLastDay() As Integer
        Get
            Return _IsLastDay
        End Get
        Set(ByVal value As Integer)
            _IsLastDay = value
        End Set
    End Property

    Private _IsDspYm As String

    ''' <summary>
    ''' Display text of the chosen period. When CkySetNewYm supplies values, it is rebuilt by
    ''' GetKyuyoShoriYM instead of being taken from the grid.
    ''' </summary>
    Public Property IsDspYm() As String
        Get
            Return _IsDspYm
        End Get
        Set(ByVal value As String)
            _IsDspYm = value
        End Set
    End Property
    Private _IsPayDay As Integer

    ''' <summary>
    ''' Pay date of the chosen period, filled the same way as IsFirstDay and IsLastDay.
    ''' </summary>
    Public Property IsPayDay() As Integer
        Get
            Return _IsPayDay
        End Get
        Set(ByVal value As Integer)
            _IsPayDay = value
        End Set
    End Property

    ''' <summary>
    ''' Pay kind passed to the constructor. The default, ShoriAll, lists both the salary and the
    ''' bonus codes of a year.
    ''' </summary>
    Public Enum ENM_SHORI_KBN As Integer
        Kyuyo = 1
        Shoyo = 2
        ShoriAll = 3
    End Enum

    ''' <summary>
    ''' Shared by every instance and replaced each time the constructor runs. It is also handed to
    ''' CkySetNewYm, so that dialog works on the same connection object.
    ''' </summary>
    Friend Shared f_clsConKyu As DataConnection


    Private _IsKijyunDay As Integer
    ''' <summary>
    ''' Set only by the edit path, from CkySetNewYm. The OK path leaves it unchanged.
    ''' </summary>
    Public Property IsKijyunDay() As Integer
        Get
            Return _IsKijyunDay
        End Get
        Set(ByVal value As Integer)
            _IsKijyunDay = value
        End Set
    End Property

    ''' <summary>
    ''' The title keeps its XAML text for ShoriAll and for 0, which becomes ShoriAll. Kyuyo gets the
    ''' salary title, and every other value gets the bonus title.
    ''' </summary>
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer, Optional ByVal ShoriKbn As Integer = ENM_SHORI_KBN.ShoriAll)

        InitializeComponent()

        ' Created before the Try, so a failure here is not caught by the handler below.
        f_clsConKyu = New DataConnection(CKRConnectionInfo.ConnectionStringKyu)

        Try
            Me.IsShoriKbn = ShoriKbn
            Me.IsCompCd = CompCd
            Me.IsShoriMonth = ShoriMonth

            Select Case Me.IsShoriKbn
                Case 0
                    Me.IsShoriKbn = ENM_SHORI_KBN.ShoriAll
                Case ENM_SHORI_KBN.ShoriAll
                Case ENM_SHORI_KBN.Kyuyo
                    Me.xtxtTitle.Content = "処理対象年月を選択してください（給与）"
                Case Else
                    Me.xtxtTitle.Content = "処理対象年月を選択してください（賞与）"
            End Select

            ' Maps the incoming code to a year tab. For example, 34 gives ZenNen, 55 gives
            ' ZenZenNen, and 0 or a negative code gives HonNen.
            If Me.IsShoriMonth <= 20 Then
                Me.IsShoriNendo = ENM_NENDO_KBN.HonNen
            ElseIf Me.IsShoriMonth >= 21 AndAlso Me.IsShoriMonth <= 40 Then
                Me.IsShoriNendo = ENM_NENDO_KBN.ZenNen
            Else
                Me.IsShoriNendo = ENM_NENDO_KBN.ZenZenNen
            End If

            'ラジオボタン初期値セット
            CkrFunc.IsCheckedEnumValue(Me.docNendo, GetType(ENM_NENDO_KBN), Me.IsShoriNendo)

            'グリッドバインド処理
            SetDataBinding()

        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try

        ' Attached outside the Try, so a double-click still works even if the first grid load
        ' failed.
        AddHandler xdgdDialog.MouseDoubleClick, AddressOf XdgdDialog_MouseDoubleClick

    End Sub


    ''' <summary>
    ''' Selection waits until the content has rendered, so the grid already has the records created
    ''' by the constructor's binding.
    ''' </summary>
    Private Sub CkrGetYm_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            'レコードが存在すればレコードを選択状態にする

            SelectRecord()

        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Any exception during selection closes the dialog with False. A plain "No" on the period-13
    ''' prompt, or a cancelled CkySetNewYm, returns normally and leaves the dialog open.
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        Try
            SetGridDataValue()

        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
            Me.DialogResult = False
        End Try
    End Sub

    ''' <summary>
    ''' A double-click on a row does what OK does.
    ''' </summary>
    Private Sub XdgdDialog_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        CkrSelectDialogButton_OnOkClick(sender, e)
    End Sub

    Private Sub CkrSelectDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            Me.DialogResult = False

        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the edit path. It differs from OK in that CkySetNewYm is opened for every row, not only
    ''' for rows shown as "未処理".
    ''' </summary>
    Private Sub BtnHenshu_Click(sender As Object, e As RoutedEventArgs) Handles btnHenshu.Click
        Try

            SetGridDataValueHenshu()

        Catch ex As Exception
            Call CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
            Me.DialogResult = False
        End Try
    End Sub

    ''' <summary>
    ''' Yes/No prompt shown by both selection paths before a period-13 row that is still "未処理" is
    ''' taken. Answering No leaves the dialog open with nothing changed.
    ''' </summary>
    Public Const KYS_MSG_TUKISU13 As String = "●この処理テーブルは13月目のエリアです｡" & vbNewLine & vbNewLine _
                                 & "　年末調整のサイクル等が変更された場合等に" & vbNewLine & "　年１３回給与支給する時のみ使用されるエリアです。" & vbNewLine & vbNewLine _
                                 & "※この場所で翌年度の給与計算はしないで下さい｡" & vbNewLine & vbNewLine _
                                 & "　この場所で計算された給与は本年度の年末調整累計額に" & vbNewLine _
                                 & "　加算されます｡ " & vbNewLine & vbNewLine _
                                 & "　この処理テーブルを使用しますか？"

    ''' <summary>
    ''' Result of the OK path. With no active row it returns False. A "未処理" row returns True only
    ''' after CkySetNewYm supplies its dates. Any other row returns True after SF001's
    ''' current-period column is set to that row's code.
    ''' </summary>
    Private Sub SetGridDataValue()
        Dim objGridData As Infragistics.Windows.DataPresenter.DataRecord
        Dim sql As String

        objGridData = xdgdDialog.ActiveRecord
        If Not IsNothing(objGridData) Then
            ' The period-13 prompt applies only when both checks hold: the code is 13 and the row
            ' has not been processed yet.
            If CnvCInt(objGridData.Cells("ShoriMonth").Value, 0) = 13 Then
                If CnvCStr(objGridData.Cells("YmDsp").Value, "") = "未処理" Then
                    If CkrMessage.IsShowMessageYesNo(CkyGetYmKeisan.KYS_MSG_TUKISU13, False) = False Then
                        Exit Sub
                    End If
                End If
            End If

            ' These properties are overwritten before the dialog outcome is known. A cancelled
            ' CkySetNewYm therefore still leaves the row's values in them.
            Me.IsShoriMonth = CnvCInt(objGridData.Cells("ShoriMonth").Value, 0)
            Me.IsYm = CnvCInt(objGridData.Cells("Ym").Value, 0)
            Me.IsFirstDay = CnvCInt(objGridData.Cells("FirstDay").Value, 0)
            Me.IsLastDay = CnvCInt(objGridData.Cells("LastDay").Value, 0)
            Me.IsPayDay = CnvCInt(objGridData.Cells("PayDay").Value, 0)
            Me.IsDspYm = CnvCStr(objGridData.Cells("YmDsp").Value, "")
            ' "未処理" rows come only from the placeholders that SetDataBinding adds. Their Ym and
            ' dates are 0, so real values must come from CkySetNewYm.
            If Me.IsDspYm = "未処理" Then
                Dim frmNewYm As CkySetNewYm
                frmNewYm = New CkySetNewYm(f_clsConKyu, Me.IsCompCd, Me.IsShoriMonth)
                ' ShowDialog returns a nullable Boolean. A False or empty result skips the block,
                ' and the dialog stays open.
                If frmNewYm.ShowDialog() Then
                    Me.IsYm = frmNewYm.p_intSyoriYm
                    Me.IsFirstDay = frmNewYm.p_intNipoSYmd
                    Me.IsLastDay = frmNewYm.p_intNipoEYmd
                    Me.IsPayDay = frmNewYm.p_intShikyuYmd
                    ' IsShoriMonth is still the row's code here, because this path does not take a
                    ' period code from CkySetNewYm.
                    Me.IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, Me.IsShoriMonth, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)

                    DialogResult = True

                End If
            Else
                ' The company and period values are formatted straight into the SQL text.
                sql = String.Format("UPDATE SF001 SET 現在処理月 = {0} WHERE 会社コード={1} ", Me.IsShoriMonth, Me.IsCompCd)
                f_clsConKyu.ExecuteNonQuery(sql)
                DialogResult = True

            End If

        Else
            ' An empty grid selection closes the dialog with False, and no property is changed.
            DialogResult = False
        End If


    End Sub


    ''' <summary>
    ''' Edit path. It reopens CkySetNewYm on whichever row is active and adopts the period code that
    ''' dialog returns, even when it is cancelled. It then rebuilds the grid, but it does not write
    ''' to SF001.
    ''' </summary>
    Private Sub SetGridDataValueHenshu()
        Dim objGridData As Infragistics.Windows.DataPresenter.DataRecord

        objGridData = xdgdDialog.ActiveRecord
        If Not IsNothing(objGridData) Then
            If CnvCInt(objGridData.Cells("ShoriMonth").Value, 0) = 13 Then
                If CnvCStr(objGridData.Cells("YmDsp").Value, "") = "未処理" Then
                    If CkrMessage.IsShowMessageYesNo(CkyGetYmKeisan.KYS_MSG_TUKISU13, False) = False Then
                        Exit Sub
                    End If
                End If
            End If

            Me.IsShoriMonth = CnvCInt(objGridData.Cells("ShoriMonth").Value, 0)
            Me.IsYm = CnvCInt(objGridData.Cells("Ym").Value, 0)
            Me.IsFirstDay = CnvCInt(objGridData.Cells("FirstDay").Value, 0)
            Me.IsLastDay = CnvCInt(objGridData.Cells("LastDay").Value, 0)
            Me.IsPayDay = CnvCInt(objGridData.Cells("PayDay").Value, 0)
            Me.IsDspYm = CnvCStr(objGridData.Cells("YmDsp").Value, "")

            Dim frmNewYm As CkySetNewYm
            frmNewYm = New CkySetNewYm(f_clsConKyu, Me.IsCompCd, Me.IsShoriMonth)
            If frmNewYm.ShowDialog() Then
                ' The period code may change here. The later SelectRecord looks for this code, not
                ' for the row that was clicked.
                Me.IsShoriMonth = frmNewYm.p_intSyoriTuki
                Me.IsYm = frmNewYm.p_intSyoriYm
                Me.IsFirstDay = frmNewYm.p_intNipoSYmd
                Me.IsLastDay = frmNewYm.p_intNipoEYmd
                Me.IsPayDay = frmNewYm.p_intShikyuYmd
                Me.IsKijyunDay = frmNewYm.p_intKijyunDay
                Me.IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, Me.IsShoriMonth, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)
                DialogResult = True

            Else
                ' Even on cancel, the code is taken from CkySetNewYm, so the reselection after the
                ' rebuild follows that dialog's value.
                Me.IsShoriMonth = frmNewYm.p_intSyoriTuki

            End If

            ' Runs even after DialogResult became True. The rebuild keeps the current
            ' IsShoriNendo, so a returned code outside that year's range is not found, and
            ' SelectRecord falls back to the first displayed record.
            SetDataBinding()
            SelectRecord()

        Else
            DialogResult = False
        End If


    End Sub

    ''' <summary>
    ''' GridViewにデータ取得したデータをセットする処理
    ''' </summary>
    Private Function SetDataBinding() As Boolean
        Dim ShoriCode As Integer
        Dim Mode As CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY
        Dim blnRet As Boolean
        Dim sb As New System.Text.StringBuilder
        Dim strWhere As String = ""
        Dim strColumnYm As String
        Dim strColumnPayDay As String
        Dim objList As New ObservableCollection(Of GridDataItems)

        ' Builds the code range from pay kind and year tab. Bonus-only covers 14–18, 34–38 or
        ' 54–58. ShoriAll covers 1–18, 21–38 or 41–58. Salary and any other value cover 1–13,
        ' 21–33 or 41–53. For example, Shoyo with ZenNen gives 34 to 38.
        Select Case Me.IsShoriKbn
            Case ENM_SHORI_KBN.Shoyo
                Select Case Me.IsShoriNendo
                    Case ENM_NENDO_KBN.ZenNen
                        strWhere = "処理月数 BETWEEN 34 AND 38 "
                    Case ENM_NENDO_KBN.ZenZenNen
                        strWhere = "処理月数 BETWEEN 54 AND 58 "
                    Case Else
                        strWhere = "処理月数 BETWEEN 14 AND 18 "
                End Select

            Case ENM_SHORI_KBN.ShoriAll
                Select Case Me.IsShoriNendo
                    Case ENM_NENDO_KBN.ZenNen
                        strWhere = "処理月数 BETWEEN 21 AND 38"
                    Case ENM_NENDO_KBN.ZenZenNen
                        strWhere = "処理月数 BETWEEN 41 AND 58"
                    Case Else
                        strWhere = "処理月数 BETWEEN 1 AND 18"
                End Select
            Case Else
                Select Case Me.IsShoriNendo
                    Case ENM_NENDO_KBN.ZenNen
                        strWhere = "処理月数 BETWEEN 21 AND 33 "
                    Case ENM_NENDO_KBN.ZenZenNen
                        strWhere = "処理月数 BETWEEN 41 AND 53 "
                    Case Else
                        strWhere = "処理月数 BETWEEN 1 AND 13 "
                End Select
        End Select


        ' Gives one row per SF010 period code of the company. The single SF001 row of the company
        ' is joined in, so its per-period columns can be picked by name below. ORDER BY ensures
        ' the last row read has the highest code.
        sb.AppendLine("SELECT")
        sb.AppendLine("処理月数")
        sb.AppendLine(",作業日報期間開始")
        sb.AppendLine(",作業日報期間終了")
        sb.AppendLine(",SF001.*")
        sb.AppendLine("FROM SF010")
        sb.AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")

        sb.AppendFormat(" WHERE SF010.会社コード={0} AND {1}", Me.IsCompCd, strWhere)

        sb.AppendLine("ORDER BY 処理月数")
        Try
            ' The connection is closed in the Finally block, so the reader and the connection are
            ' released even if a conversion below throws.
            f_clsConKyu.Open()

            Using dtrData As SqlClient.SqlDataReader = f_clsConKyu.ExecuteReader(sb.ToString)
                If dtrData.HasRows Then
                    While dtrData.Read
                        ShoriCode = CnvCInt(dtrData("処理月数"), 0)

                        ' The SF001 columns are chosen by code. For example, code 5 reads 年月5 and
                        ' 支給年月日5, while codes 20, 40 and 60 read 年度N and 空きN instead.
                        Select Case ShoriCode
                            Case 20, 40, 60
                                strColumnYm = String.Format("年度{0}", ShoriCode)
                                strColumnPayDay = String.Format("空き{0}", ShoriCode)
                            Case Else
                                strColumnYm = String.Format("年月{0}", ShoriCode)
                                strColumnPayDay = String.Format("支給年月日{0}", ShoriCode)
                        End Select

                        Dim objCols As New GridDataItems With {
                           .ShoriMonth = ShoriCode,
                           .PayDay = CnvCInt(dtrData(strColumnPayDay), 0),
                           .FirstDay = CnvCInt(dtrData("作業日報期間開始"), 0),
                           .LastDay = CnvCInt(dtrData("作業日報期間終了"), 0)}

                        objCols.Ym = CnvCInt(dtrData(strColumnYm), 0)
                        ' YmDsp comes from GetKyuyoShoriYM and YmDsp2 from MakeShoriYmStringKy.
                        ' The selection handlers compare YmDsp with "未処理", so only placeholder
                        ' rows should carry that text.
                        objCols.YmDsp = CkrCmnFunc.GetKyuyoShoriYM(False, ShoriCode, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)

                        ' The order of these cases matters. Each Is < test only catches what the
                        ' earlier cases let through, so 19 and 21 to 33 give Shoyo, and 39 and 41
                        ' to 53 give Suitei. A code matching no case keeps the Mode left from the
                        ' previous row.
                        Select Case ShoriCode
                            Case Is < 14
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Normal
                            Case 14 To 18
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Daikou
                            Case 20
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Nen
                            Case Is < 34
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo
                            Case 34 To 38
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo_Daikou
                            Case 40
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Shoyo_Nen
                            Case Is < 54
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei
                            Case 54 To 58
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei_Daikou
                            Case 60
                                Mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.Suitei_Nen
                        End Select
                        objCols.YmDsp2 = CkrCmnFunc.MakeShoriYmStringKy(ShoriCode, 0, Mode)


                        ' Codes 20, 40 and 60 get empty date text. All other codes have their
                        ' integer dates formatted by MakeShoriYmdStringKy.
                        Select Case ShoriCode
                            Case 20, 40, 60
                                objCols.PayDayDsp = ""
                                objCols.FirstDayDsp = ""
                                objCols.LastDayDsp = ""
                            Case Else
                                objCols.PayDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objCols.PayDay)
                                objCols.FirstDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objCols.FirstDay)
                                objCols.LastDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objCols.LastDay)
                        End Select
                        objList.Add(objCols)
                    End While

                    ' ShoriCode still holds the last and highest code read. If the range is not
                    ' yet full, one "未処理" row for the next code is appended. For example, salary
                    ' rows 1 to 4 add row 5, and bonus rows 14 and 15 add row 16. Each For loop
                    ' runs exactly once.
                    If IsShoriKbn = ENM_SHORI_KBN.Shoyo Then
                        If ShoriCode < 18 Then
                            For intCount As Integer = ShoriCode + 1 To ShoriCode + 1
                                Dim objCols As New GridDataItems With {
                                                    .ShoriMonth = intCount,
                                                    .PayDay = 0,
                                                    .FirstDay = 0,
                                                    .LastDay = 0}

                                objCols.Ym = 0
                                objCols.YmDsp = "未処理"
                                objCols.PayDayDsp = ""
                                objCols.FirstDayDsp = ""
                                objCols.LastDayDsp = ""
                                objCols.YmDsp2 = "未処理"
                                objList.Add(objCols)
                            Next
                        End If
                    Else
                        ' The limit is 13 for every kind except Shoyo. A ShoriAll year that stops
                        ' at code 13 or above therefore gets no placeholder. A ZenNen or ZenZenNen
                        ' list never gets one either, since its codes start at 21 or above.
                        If ShoriCode < 13 Then
                            For intCount As Integer = ShoriCode + 1 To ShoriCode + 1
                                Dim objCols As New GridDataItems With {
                                                      .ShoriMonth = intCount,
                                                      .PayDay = 0,
                                                      .FirstDay = 0,
                                                      .LastDay = 0}

                                objCols.Ym = 0
                                objCols.YmDsp = "未処理"
                                objCols.PayDayDsp = ""
                                objCols.FirstDayDsp = ""
                                objCols.LastDayDsp = ""
                                objCols.YmDsp2 = "未処理"
                                objList.Add(objCols)
                            Next
                        End If
                    End If

                    xdgdDialog.DataSource = objList
                    blnRet = True

                Else
                    ' With no rows at all, the grid gets a single "未処理" row. It is code 14 for
                    ' Shoyo and code 1 otherwise, whatever year tab is selected.
                    If IsShoriKbn = ENM_SHORI_KBN.Shoyo Then

                        For intCount As Integer = 14 To 14
                            Dim objCols As New GridDataItems With {
                                .ShoriMonth = intCount,
                                .PayDay = 0,
                                .FirstDay = 0,
                                .LastDay = 0}

                            objCols.Ym = 0
                            objCols.YmDsp = "未処理"
                            objCols.PayDayDsp = ""
                            objCols.FirstDayDsp = ""
                            objCols.LastDayDsp = ""
                            objCols.YmDsp2 = "未処理"
                            objList.Add(objCols)
                        Next
                    Else
                        For intCount As Integer = 1 To 1
                            Dim objCols As New GridDataItems With {
                                                   .ShoriMonth = intCount,
                                                   .PayDay = 0,
                                                   .FirstDay = 0,
                                                   .LastDay = 0}

                            objCols.Ym = 0
                            objCols.YmDsp = "未処理"
                            objCols.PayDayDsp = ""
                            objCols.FirstDayDsp = ""
                            objCols.LastDayDsp = ""
                            objCols.YmDsp2 = "未処理"
                            objList.Add(objCols)
                        Next
                    End If

                    xdgdDialog.DataSource = objList

                    ' False only means that no stored period was found. The grid is still bound to
                    ' the placeholder. The constructor and the other callers ignore this return
                    ' value.
                    blnRet = False
                End If
            End Using

        Finally
            ' Runs after the Using block has disposed the reader, including when an exception is
            ' thrown.
            f_clsConKyu.Close()
        End Try

        Return blnRet


    End Function

    ''' <summary>
    ''' レコードを選択状態にする
    ''' </summary>
    Private Sub SelectRecord()

        Dim isLevelCodeSelect As Boolean

        ' A code of 0 or below skips the search, and the grid goes to its first displayed record.
        If Me.IsShoriMonth > 0 Then
            isLevelCodeSelect = False
            For i As Integer = 0 To Me.xdgdDialog.Records.Count - 1
                ' Matches on the ShoriMonth cell, so the first row with the same code becomes
                ' active. A placeholder row can be matched the same way.
                If CnvCInt(CType(Me.xdgdDialog.Records(i), Infragistics.Windows.DataPresenter.DataRecord).Cells("ShoriMonth").Value, 0).Equals(Me.IsShoriMonth) Then
                    Me.xdgdDialog.ActiveRecord = Me.xdgdDialog.Records(i)
                    Me.xdgdDialog.Records(i).IsActive = True
                    ' The grid first scrolls to its last record and then to the active one, so the
                    ' active row is the one left in view.
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.Records(Me.xdgdDialog.Records.Count - 1))
                    Me.xdgdDialog.BringRecordIntoView(Me.xdgdDialog.ActiveRecord)
                    isLevelCodeSelect = True
                    Exit For
                End If
            Next

            ' Also covers a code that exists but lies outside the current year's range, for
            ' example after switching tabs.
            If Not isLevelCodeSelect Then
                Me.xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
            End If
        Else
            Me.xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)

        End If

    End Sub

    ''' <summary>
    ''' IsCheckedプロパティを変更時
    ''' </summary>
    Private Sub radHonNen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles radHonNen.Click
        ' IsShoriMonth is kept across tab changes, so the same code is reselected only if it falls
        ' in the new year's range. Otherwise SelectRecord shows the first record.
        Me.IsShoriNendo = ENM_NENDO_KBN.HonNen
        SetDataBinding()
        SelectRecord()
    End Sub

    Private Sub radZenNen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles radZenNen.Click
        Me.IsShoriNendo = ENM_NENDO_KBN.ZenNen
        SetDataBinding()
        SelectRecord()
    End Sub

    Private Sub radZenZenNen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles radZenZenNen.Click
        Me.IsShoriNendo = ENM_NENDO_KBN.ZenZenNen
        SetDataBinding()
        SelectRecord()
    End Sub

    ''' <summary>
    ''' Row model for the grid. The selection handlers read cells by the property names ShoriMonth,
    ''' Ym, FirstDay, LastDay, PayDay and YmDsp, so renaming any of these breaks those lookups.
    ''' Every value is set before the row is added to the bound collection.
    ''' </summary>
    Private Class GridDataItems
        Implements INotifyPropertyChanged

        Public Property YmDsp2 As String
        Public Property PayDayDsp As String
        Public Property FirstDayDsp As String
        Public Property LastDayDsp As String
        Public Property YmDsp As String
        Public Property Ym() As Integer
            Get
                Return _Ym
            End Get
            Set(value As Integer)
                _Ym = value
            End Set
        End Property
        Private _Ym As Integer

        Public Property PayDay() As Integer
            Get
                Return _PayDay
            End Get
            Set(value As Integer)
                _PayDay = value
            End Set
        End Property
        Private _PayDay As Integer

        Public Property FirstDay() As Integer
            Get
                Return _FirstDay
            End Get
            Set(value As Integer)
                _FirstDay = value
            End Set
        End Property
        Private _FirstDay As Integer

        Public Property LastDay() As Integer
            Get
                Return _LastDay
            End Get
            Set(value As Integer)
                _LastDay = value
            End Set
        End Property
        Private _LastDay As Integer

        Public Property ShoriMonth() As Integer
            Get
                Return _ShoriMonth
            End Get
            Set(value As Integer)
                _ShoriMonth = value
            End Set
        End Property
        Private _ShoriMonth As Integer

        ''' <summary>
        ''' Declared to satisfy the interface. None of the setters in this class raise it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class
End Class
