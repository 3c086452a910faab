' Shows a dialog that lists the processing-month codes (処理月数) of one company from SF010, joined
' with SF001, and returns the row the user confirms. The constructor maps the incoming month code
' to a year band, checks that band's radio button and fills the grid through SetDataBinding. Once
' the content has rendered, SelectRecord activates the row whose code equals the incoming month.
' Each radio click resets IsShoriNendo and reloads the grid. OK or a double-click copies the
' active row into the public Is* properties and sets DialogResult, so the caller reads those
' properties after the dialog closes.
Imports CKRCOMCONTROL
Imports CKRBASELIBRARY
Imports COMLIBRARY
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Collections.ObjectModel
Imports Infragistics.Windows.Editors

''' <summary>
''' ユーザー年月取得ダイアログ
''' </summary>
Partial Public Class CkyGetYmJidoSiwake
    Inherits System.Windows.Window

#Region "変数、構造体"

    ''' <summary>会社コード</summary>
    Private _IsCompCd As Integer
    ''' <summary>
    ''' Company code. SetDataBinding writes it into the WHERE clause with AppendFormat, and because
    ''' it is an Integer only digits reach the SQL text.
    ''' </summary>
    Public Property IsCompCd() As Integer
        Get
            Return _IsCompCd
        End Get
        Set(Value As Integer)
            _IsCompCd = Value
        End Set
    End Property
    Private _IsShoriMonth As Integer

    ''' <summary>
    ''' Month code passed in by the caller. It picks the initial year band and the row SelectRecord
    ''' activates. A value of 0 or less means no row is preselected.
    ''' </summary>
    Public Property IsShoriMonth() As Integer
        Get
            Return _IsShoriMonth
        End Get
        Set(Value As Integer)
            _IsShoriMonth = Value
        End Set
    End Property
    Private _IsShoriNendo As Integer
    ''' <summary>
    ''' Holds an ENM_NENDO_KBN value. The constructor and the three radio handlers set it, and
    ''' SetDataBinding reads it to choose the month-code range.
    ''' </summary>
    Public Property IsShoriNendo() As Integer
        Get
            Return _IsShoriNendo
        End Get
        Set(Value As Integer)
            _IsShoriNendo = Value
        End Set
    End Property

    ''' <summary>
    ''' 処理対象年月（西暦）
    ''' </summary>
    Private _IsYm As Integer

    ''' <summary>
    ''' Like the other result properties, it is written only by SetGridDataValue when an active
    ''' record exists. It is meaningful to the caller only after DialogResult is True.
    ''' </summary>
    Public Property IsYm() As Integer
        Get
            Return _IsYm
        End Get
        Set(Value As Integer)
            _IsYm = Value
        End Set
    End Property

    ''' <summary>
    ''' 処理対象期間開始（西暦）
    ''' </summary>
    Private _IsFirstDay As Integer

    Public Property IsFirstDay() As Integer
        Get
            Return _IsFirstDay
        End Get
        Set(Value As Integer)
            _IsFirstDay = Value
        End Set
    End Property

    ''' <summary>
    ''' 処理対象期間終了（西暦）
    ''' </summary>
    Private _IsLastDay As Integer

    Public Property IsLastDay() As Integer
        Get
            Return _IsLastDay
        End Get
        Set(Value As Integer)
            _IsLastDay = Value
        End Set
    End Property

    ''' <summary>
    ''' Receives the row's YmDsp text, built in Normal mode, not the YmDsp2 column text.
    ''' </summary>
    Private _IsDspYm As String
    Public Property IsDspYm() As String
        Get
            Return _IsDspYm
        End Get
        Set(Value As String)
            _IsDspYm = Value
        End Set
    End Property

    ''' <summary>
    ''' Pay date of the chosen row. SetDataBinding reads it from a column whose name depends on the
    ''' month code.
    ''' </summary>
    Private _IsPayDay As Integer
    Public Property IsPayDay() As Integer
        Get
            Return _IsPayDay
        End Get
        Set(Value As Integer)
            _IsPayDay = Value
        End Set
    End Property
    ''' <summary>
    ''' Shared by all instances. Each constructor call replaces it with a new connection, and
    ''' SetDataBinding opens and closes it around every query.
    ''' </summary>
    Friend Shared f_clsConKyu As DataConnection

    ''' <summary>
    ''' Becomes 0 when the row's 労務自動仕訳日付 is empty or does not convert, and IsMakeDspDay is then an
    ''' empty string.
    ''' </summary>
    Private _IsMakeDay As Integer
    Public Property IsMakeDay() As Integer
        Get
            Return _IsMakeDay
        End Get
        Set(Value As Integer)
            _IsMakeDay = Value
        End Set
    End Property
    Private _IsMakeDspDay As String

    Public Property IsMakeDspDay() As String
        Get
            Return _IsMakeDspDay
        End Get
        Set(Value As String)
            _IsMakeDspDay = Value
        End Set
    End Property


#End Region

#Region "列挙体"

    ''' <summary>
    ''' 年度区分
    ''' </summary>
    Public Enum ENM_NENDO_KBN As Integer
        ''' <summary>
        ''' Values 1 to 3 are given to CkrFunc.IsCheckedEnumValue with docNendo, and SetDataBinding
        ''' switches on them to pick the SQL range.
        ''' </summary>
        HonNen = 1
        ZenNen
        ZenZenNen
    End Enum

    ''' <summary>
    ''' 処理種別
    ''' </summary>
    Public Enum ENM_SHORI_KBN As Integer
        Kyuyo = 1
        Shoyo
        ShoriAll
    End Enum
#End Region

#Region "処理日付データ作成用クラス"
    ''' <summary>
    ''' 処理日付データ作成用クラス
    ''' </summary>
    Private Class GridDataItems
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' One grid row per month code. Integer properties carry values back to the caller, and the
        ''' *Dsp strings are for display. SetGridDataValue and SelectRecord read cells by these
        ''' property names ("Ym", "FirstDay", "PayDay", ...), so renaming a property breaks those
        ''' lookups.
        ''' </summary>
        Private _YmDsp2 As String
        Public Property YmDsp2() As String
            Get
                Return _YmDsp2
            End Get
            Set(Value As String)
                _YmDsp2 = Value
            End Set
        End Property
        Private _PayDayDsp As String
        Public Property PayDayDsp() As String
            Get
                Return _PayDayDsp
            End Get
            Set(Value As String)
                _PayDayDsp = Value
            End Set
        End Property
        Private _FirstDayDsp As String
        Public Property FirstDayDsp() As String
            Get
                Return _FirstDayDsp
            End Get
            Set(Value As String)
                _FirstDayDsp = Value
            End Set
        End Property
        Private _LastDayDsp As String
        Public Property LastDayDsp() As String
            Get
                Return _LastDayDsp
            End Get
            Set(Value As String)
                _LastDayDsp = Value
            End Set
        End Property
        Private _MakeDayDsp As String
        Public Property MakeDayDsp() As String
            Get
                Return _MakeDayDsp
            End Get
            Set(Value As String)
                _MakeDayDsp = Value
            End Set
        End Property

        Private _YmDsp As String
        ''' <summary>
        ''' 表示用年月(和暦)
        ''' </summary>
        Public Property YmDsp() As String
            Get
                Return _YmDsp
            End Get
            Set(Value As String)
                _YmDsp = Value
            End Set
        End Property


        Private _Ym As Integer
        ''' <summary>
        ''' 対象処理年月
        ''' </summary>
        Public Property Ym() As Integer
            Get
                Return _Ym
            End Get
            Set(Value As Integer)
                _Ym = Value
            End Set
        End Property

        Private _PayDay As Integer
        Public Property PayDay() As Integer
            Get
                Return _PayDay
            End Get
            Set(Value As Integer)
                _PayDay = Value
            End Set
        End Property

        Private _FirstDay As Integer
        Public Property FirstDay() As Integer
            Get
                Return _FirstDay
            End Get
            Set(Value As Integer)
                _FirstDay = Value
            End Set
        End Property
        Private _LastDay As Integer

        Public Property LastDay() As Integer
            Get
                Return _LastDay
            End Get
            Set(Value As Integer)
                _LastDay = Value
            End Set
        End Property

        Private _MakeDay As Integer

        Public Property MakeDay() As Integer
            Get
                Return _MakeDay
            End Get
            Set(Value As Integer)
                _MakeDay = Value
            End Set
        End Property

        ''' <summary>
        ''' The setters never raise this event. SetDataBinding assigns every property before adding
        ''' the item to the bound collection, so the grid sees the final values.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    End Class
#End Region

#Region "初期処理"

    ''' <summary>
    ''' InitializeComponent must run first so the controls exist, and the connection must exist
    ''' before SetDataBinding queries through it.
    ''' </summary>
    Public Sub New(CompCd As Integer, ShoriMonth As Integer)

        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        f_clsConKyu = New DataConnection(CKRConnectionInfo.ConnectionStringKyu)

        Try
            Me.IsCompCd = CompCd
            Me.IsShoriMonth = ShoriMonth
            Me.xtxtTitle.Content = "処理対象年月を選択してください（給与）"
            ' Example: 5 or 20 gives HonNen, 25 or 40 gives ZenNen, and 45 gives ZenZenNen. A code
            ' of 0 falls into HonNen.
            If (Me.IsShoriMonth <= 20) Then
                ' 本年度
                Me.IsShoriNendo = ENM_NENDO_KBN.HonNen
            ElseIf (Me.IsShoriMonth >= 21 AndAlso Me.IsShoriMonth <= 40) Then
                ' 前年度
                Me.IsShoriNendo = ENM_NENDO_KBN.ZenNen
            Else
                ' 前々年度
                Me.IsShoriNendo = ENM_NENDO_KBN.ZenZenNen
            End If
            ' 表示項目のラジオボタンを選択済みにする
            CkrFunc.IsCheckedEnumValue(Me.docNendo, GetType(ENM_NENDO_KBN), Me.IsShoriNendo)

            ' 年月情報を設定
            Call SetDataBinding()

        Catch ex As Exception
            ' The error is reported, but the dialog still opens, possibly with an empty grid.
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try

        ' Attached outside the Try, so double-click confirmation works even if loading failed.
        AddHandler xdgdDialog.MouseDoubleClick, AddressOf XdgdDialog_MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Row selection waits until the window content has rendered instead of running in the
    ''' constructor.
    ''' </summary>
    Private Sub CkrGetYm_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Try
            ' 選択レコードを設定
            Call SelectRecord()

        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

#End Region

#Region "クリックイベント"

    ''' <summary>
    ''' 確定
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnOkClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        ' SetGridDataValue sets DialogResult, which closes a window shown with ShowDialog. Setting
        ' it on a window shown another way throws, and the error is reported here.
        Try
            ' 処理選択データを取得
            Call SetGridDataValue()
        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' ダブルクリック（確定と同じ）
    ''' </summary>
    Private Sub XdgdDialog_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Fires for a double-click anywhere on the grid control and confirms whichever record is
        ' active at that moment.
        Call CkrSelectDialogButton_OnOkClick(sender, e)
    End Sub

    ''' <summary>
    ''' キャンセル
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnCancelClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            ' Closes as a cancellation and leaves the Is* result properties unchanged.
            Me.DialogResult = False
        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

#End Region

#Region "ラジオボタン選択処理"

    ''' <summary>
    ''' ラジオボタン"本年度選択"イベント
    ''' </summary>
    ''' <remarks>
    ''' データグリッドに表示している処理年月を再度抽出し直す
    ''' </remarks>
    Private Sub radHonNen_Click(sender As Object, e As RoutedEventArgs) Handles radHonNen.Click
        ' 年度区分に本年度を設定
        Me.IsShoriNendo = ENM_NENDO_KBN.HonNen

        ' データグリッドに表示している処理月を設定
        Call SetDataBinding()
    End Sub

    ''' <summary>
    ''' ラジオボタン"前年選択"イベント
    ''' </summary>
    ''' <remarks>
    ''' データグリッドに表示している処理年月を再度抽出し直す
    ''' </remarks>
    Private Sub radZenNen_Click(sender As Object, e As RoutedEventArgs) Handles radZenNen.Click
        ' 年度区分に前年度を設定
        Me.IsShoriNendo = ENM_NENDO_KBN.ZenNen

        ' データグリッドに表示している処理月を設定
        Call SetDataBinding()
    End Sub

    ''' <summary>
    ''' ラジオボタン"前々年度"選択イベント
    ''' </summary>
    ''' <remarks>
    ''' データグリッドに表示している処理年月を再度抽出し直す
    ''' </remarks>
    Private Sub radZenZenNen_Click(sender As Object, e As RoutedEventArgs) Handles radZenZenNen.Click
        ' 年度区分に前々年度を設定
        Me.IsShoriNendo = ENM_NENDO_KBN.ZenZenNen

        ' データグリッドに表示している処理月を設定
        Call SetDataBinding()
    End Sub


#End Region

#Region "データグリッドの値をセット"

    ''' <summary>
    ''' データグリッドの値をセット
    ''' </summary>
    Private Sub SetGridDataValue()
        ' ActiveRecord must be a DataRecord or Nothing. Any other record type makes DirectCast
        ' throw, and the OK handler reports that exception.
        Dim setDataRecord As Infragistics.Windows.DataPresenter.DataRecord = DirectCast(xdgdDialog.ActiveRecord, Infragistics.Windows.DataPresenter.DataRecord)

        ' アクティブレコードがあれば
        If Not setDataRecord Is Nothing Then
            ' 処理対象年月（ディレクトリ名）
            Me.IsYm = CKRBASELIBRARY.CkrFunc.CnvCInt(setDataRecord.Cells("Ym").Value, 0)

            ' 処理対象期間開始
            Me.IsFirstDay = CKRBASELIBRARY.CkrFunc.CnvCInt(setDataRecord.Cells("FirstDay").Value, 0)

            ' 処理対象期間終了
            Me.IsLastDay = CKRBASELIBRARY.CkrFunc.CnvCInt(setDataRecord.Cells("LastDay").Value, 0)

            ' Cell names here must match the GridDataItems property names.
            Me.IsPayDay = CKRBASELIBRARY.CkrFunc.CnvCInt(setDataRecord.Cells("PayDay").Value, 0)
            Me.IsDspYm = CKRBASELIBRARY.CkrFunc.CnvCStr(setDataRecord.Cells("YmDsp").Value, "")

            Me.IsMakeDay = CKRBASELIBRARY.CkrFunc.CnvCInt(setDataRecord.Cells("MakeDay").Value, 0)
            Me.IsMakeDspDay = CKRBASELIBRARY.CkrFunc.CnvCStr(setDataRecord.Cells("MakeDayDsp").Value, "")

            Me.DialogResult = True
        Else
            ' With no active record, OK behaves like Cancel.
            Me.DialogResult = False
        End If
    End Sub
#End Region

#Region "ラジオボタンの選択によりデータグリッドに表示している処理年月を再度抽出する"

    ''' <summary>
    ''' ラジオボタンの選択によりデータグリッドに表示している処理年月を再度抽出する
    ''' </summary>
    Private Function SetDataBinding() As Boolean
        ' Rebuilds the whole row list on every call and replaces the grid's DataSource. It returns
        ' False and clears the grid when the query yields no rows, and True otherwise.
        Dim selectSql As New StringBuilder
        Dim strywhere As String = ""
        Dim ym As Integer
        Dim payDayColumn As String
        Dim mode As CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY
        Dim objItem As GridDataItems
        Dim lstItems As New ObservableCollection(Of GridDataItems)

        ' 選択された年度区分より、抽出条件を条件設定
        Select Case (Me.IsShoriNendo)
            ' Ranges per band: ZenNen covers 21–33, ZenZenNen covers 41–53, and HonNen (the Case
            ' Else) covers 1–13 plus code 19.
            Case ENM_NENDO_KBN.ZenNen
                strywhere = "処理月数 BETWEEN 21 AND 33 "
            Case ENM_NENDO_KBN.ZenZenNen
                strywhere = "処理月数 BETWEEN 41 AND 53 "
            Case Else
                ' The OR in this text is why the WHERE clause wraps it in parentheses. Without
                ' them, code 19 rows of every company would also match.
                strywhere = "(処理月数 BETWEEN 1 AND 13) OR 処理月数 = 19 "
        End Select
        ' SF001 is joined on company code and supplies, through SF001.*, the per-month pay-date
        ' columns chosen later by name.
        With selectSql
            .AppendLine("SELECT")
            .AppendLine("処理月数")
            .AppendLine(",作業日報期間開始")
            .AppendLine(",作業日報期間終了")
            .AppendLine(",労務自動仕訳日付")
            .AppendLine(",SF001.*")
            .AppendLine("FROM SF010")
            .AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")
            ' AppendFormat adds no line break, so the trailing space after the closing parenthesis
            ' is what separates it from ORDER BY.
            .AppendFormat(" WHERE SF010.会社コード={0} AND ({1}) ", Me.IsCompCd, strywhere)
            .AppendLine("ORDER BY 処理月数")
        End With

        Try
            ' Close sits in Finally, so the connection is closed even when the read throws or the
            ' no-rows branch returns. The Using block disposes the reader first.
            f_clsConKyu.Open()
            Using dataReader As SqlDataReader = f_clsConKyu.ExecuteReader(selectSql.ToString)
                If dataReader.HasRows Then
                    While dataReader.Read

                        ' 処理月数
                        ym = CKRBASELIBRARY.CkrFunc.CnvCInt(dataReader("処理月数"), 0)
                        ' Example: code 5 reads 支給年月日5, and code 40 reads 空き40. The named column
                        ' must exist in the result, or the reader lookup throws.
                        Select Case ym
                            Case 20, 40, 60
                                payDayColumn = String.Format("空き{0}", ym)
                            Case Else
                                payDayColumn = String.Format("支給年月日{0}", ym)
                        End Select

                        objItem = New GridDataItems()

                        ' 処理月数
                        objItem.Ym = ym

                        ' Nulls or non-numeric values in these columns become 0 through CnvCInt.
                        objItem.PayDay = CkrFunc.CnvCInt(dataReader(payDayColumn), 0)
                        ' 処理対象期間開始
                        objItem.FirstDay = CkrFunc.CnvCInt(dataReader("作業日報期間開始"), 0)
                        ' 処理対象期間終了
                        objItem.LastDay = CkrFunc.CnvCInt(dataReader("作業日報期間終了"), 0)
                        ' 自動仕訳日付
                        objItem.MakeDay = CkrFunc.CnvCInt(dataReader("労務自動仕訳日付"), 0)


                        ' 表示用処理年月（和暦）
                        objItem.YmDsp = CkrCmnFunc.GetKyuyoShoriYM(False, ym, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)
                        ' Select Case takes the first matching case, so the order matters. Code 5
                        ' gives ShowNenUp, 16 gives ShowNenRoman, 19 and 25 give ShowGeppouUp, 36
                        ' gives ShowGeppouRoman, and 45 gives ShowSuppouUp. mode is declared
                        ' outside the loop, so a code matching no case keeps the previous row's
                        ' mode.
                        Select Case ym
                            Case Is < 14
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowNenUp
                            Case 14 To 18
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowNenRoman
                            Case 20
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowNenDsp

                            Case Is < 34
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowGeppouUp
                            Case 34 To 38
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowGeppouRoman
                            Case 40
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowNenDspZ

                            Case Is < 54
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowSuppouUp
                            Case 54 To 58
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowSuppouRoman
                            Case 60
                                mode = CkrCmnFunc.ENM_MAKESHORIYM_MODE_KY.ShowNenDspZZ
                        End Select
                        ' The second argument is passed as 0, and the caption comes from the month
                        ' code and the chosen mode.
                        objItem.YmDsp2 = CkrCmnFunc.MakeShoriYmStringKy(ym, 0, mode)

                        ' Pay, start and end dates are formatted even when they are 0. Only
                        ' MakeDay gets special handling below.
                        objItem.PayDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objItem.PayDay)
                        objItem.FirstDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objItem.FirstDay)
                        objItem.LastDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objItem.LastDay)
                        ' A zero automatic-journal date is shown as blank instead of being
                        ' formatted.
                        If objItem.MakeDay = 0 Then
                            objItem.MakeDayDsp = ""
                        Else
                            objItem.MakeDayDsp = CkrCmnFunc.MakeShoriYmdStringKy(objItem.MakeDay)
                        End If

                        ' Rows keep the query's ORDER BY 処理月数 order.
                        lstItems.Add(objItem)
                    End While

                    ' データソースに設定
                    xdgdDialog.DataSource = lstItems
                Else
                    ' データソースに設定
                    xdgdDialog.DataSource = Nothing
                    ' Returning from inside the Try still runs the Finally, so the connection is
                    ' closed.
                    Return False
                End If
            End Using
        Finally
            f_clsConKyu.Close()
        End Try
        Return True
    End Function

#End Region

#Region "選択対象の処理年月に該当するレコードを選択状態にする"

    ''' <summary>
    ''' 選択対象の処理年月に該当するレコードを選択状態にする
    ''' </summary>
    Private Sub SelectRecord()
        ' Scans the rows in order and activates the first one whose Ym equals IsShoriMonth.
        ' Example: IsShoriMonth 25 puts the grid on ZenNen (21–33), so row 25 is activated.
        ' IsShoriMonth 40 also chooses ZenNen, but no row 40 is loaded, so the grid falls back to
        ' the first displayed record.
        Dim BlnSetFlg As Boolean
        Dim ym As Integer

        ' 処理中の処理年月が設定されているか確認
        If (Me.IsShoriMonth > 0) Then
            ' 処理中の処理年月が設定されている場合

            ' 処理年月が設定されている場合、処理年月が同一のレコードにまず移動
            BlnSetFlg = False
            ' Every record is cast to DataRecord, which assumes the grid holds a flat list of data
            ' rows.
            For i As Integer = 0 To (xdgdDialog.Records.Count - 1)
                ym = CkrFunc.CnvCInt(DirectCast(xdgdDialog.Records(i), Infragistics.Windows.DataPresenter.DataRecord).Cells("Ym").Value, 0)
                If (ym.Equals(Me.IsShoriMonth)) Then
                    ' 処理年月が同じの為、選択を行う
                    xdgdDialog.ActiveRecord = xdgdDialog.Records(i)
                    xdgdDialog.Records(i).IsActive() = True

                    ' 選択レコードの表示
                    xdgdDialog.BringRecordIntoView(xdgdDialog.Records(xdgdDialog.Records.Count - 1))
                    ' The previous call scrolled to the last record, so this call moves back to
                    ' reach the active record.
                    xdgdDialog.BringRecordIntoView(xdgdDialog.ActiveRecord)

                    ' 選択があったものとする
                    BlnSetFlg = True
                    Exit For
                End If
            Next i

            ' Reached when the month code is not in the loaded band. The grid moves to its first
            ' displayed record instead.
            If (BlnSetFlg = False) Then
                ' 処理年月が設定されていない場合、初期表示レコードに移動
                xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
            End If

        Else
            ' 処理年月が設定されていない場合、初期表示レコードに移動
            xdgdDialog.ExecuteCommand(Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordFirstDisplayed)
        End If
    End Sub

#End Region

End Class
