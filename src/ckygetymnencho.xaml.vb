' Shows a dialog that lists the processing years for one company and returns the one the user
' picks. The constructor creates a shared connection and stores the company code, the current
' month count and the kind. SetDataBinding then reads SF010 joined with SF001 into GridDataItems
' rows bound to xdgdDialog, and once the window is rendered SelectRecord activates the row whose
' month count matches IsShoriMonth. OK copies the active row into IsShoriMonth, IsYm and IsDspYm,
' then either opens CkySetNewNendo for an unprocessed row or, for kind 1, writes 現在処理月 to SF001.
' The edit button opens CkySetNewNendo for any row, and callers read those properties after
' ShowDialog returns True.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows
Imports System.Windows.Threading
Imports CKRBASELIBRARY
Imports Infragistics.Windows.DataPresenter

Public Class CkyGetYmNencho

    ''' <summary>
    ''' Company code that filters SF010 in SetDataBinding and is passed to CkySetNewNendo and to the
    ''' SF001 update.
    ''' </summary>
    Private _IsCompCd As Integer
    Public Property IsCompCd() As Integer
        Get
            Return _IsCompCd
        End Get
        Set(ByVal value As Integer)
            _IsCompCd = value
        End Set
    End Property
    ''' <summary>
    ''' On entry it chooses the row SelectRecord activates; after OK or edit it holds the chosen
    ''' row's 処理月数.
    ''' </summary>
    Private _IsShoriMonth As Integer
    Public Property IsShoriMonth() As Integer
        Get
            Return _IsShoriMonth
        End Get
        Set(ByVal value As Integer)
            _IsShoriMonth = value
        End Set
    End Property
    ''' <summary>
    ''' Only the value 1 makes OK write 現在処理月 back to SF001; OK also hands this value to
    ''' CkySetNewNendo.
    ''' </summary>
    Private _IsShoriKbn As Integer
    Public Property IsShoriKbn() As Integer
        Get
            Return _IsShoriKbn
        End Get
        Set(ByVal value As Integer)
            _IsShoriKbn = value
        End Set
    End Property
    Private _IsShoriNendo As Integer
    Public Property IsShoriNendo() As Integer
        Get
            Return _IsShoriNendo
        End Get
        Set(ByVal value As Integer)
            _IsShoriNendo = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the chosen row's 年度 column value, or the value returned by CkySetNewNendo when that
    ''' dialog was confirmed.
    ''' </summary>
    Private _IsYm As Integer
    Public Property IsYm() As Integer
        Get
            Return _IsYm
        End Get
        Set(ByVal value As Integer)
            _IsYm = value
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
    ''' <summary>
    ''' "未処理" here marks a row with no year-month yet and sends OK into CkySetNewNendo.
    ''' </summary>
    Private _IsDspYm As String
    Public Property IsDspYm() As String
        Get
            Return _IsDspYm
        End Get
        Set(ByVal value As String)
            _IsDspYm = value
        End Set
    End Property
    ''' <summary>
    ''' Shared by every instance, so each new dialog replaces the connection; it is also handed to
    ''' CkySetNewNendo.
    ''' </summary>
    Friend Shared f_clsConKyu As COMLIBRARY.DataConnection
    ''' <summary>
    ''' Copy of the constructor's NenchoKbn that SetDataBinding reads to choose its filter.
    ''' </summary>
    Friend Shared f_intNenchoKbn As Integer
    ''' <summary>
    ''' NenchoKbn defaults to 1, which lists all three month counts.
    ''' </summary>
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer, Optional NenchoKbn As Integer = 1)
        InitializeComponent()

        'データコネクションオブジェクトの生成
        f_clsConKyu = New COMLIBRARY.DataConnection(CKRConnectionInfo.ConnectionStringKyu)

        Try
            'パブリック変数の設定
            Me.IsCompCd = CompCd
            Me.IsShoriMonth = ShoriMonth
            Me.IsShoriKbn = NenchoKbn
            xtxtTitle.Content = "処理対象年度を選択してください"

            ' Must be set before SetDataBinding runs, because this shared field, not IsShoriKbn,
            ' decides which month counts are queried.
            f_intNenchoKbn = NenchoKbn
            '積み上げグリッドへ
            Call SetDataBinding()
        Catch ex As Exception
            ' Load errors are only shown; the window still opens with whatever rows were bound.
            CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' One grid row; the property names must match the cell keys "ShoriMonth", "Ym" and "YmDsp"
    ''' that the handlers read back from the active record.
    ''' </summary>
    Private Class GridDataItems
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' 年度名
        ''' </summary>
        Public Property YmDsp As String
        ''' <summary>
        ''' 年月
        ''' </summary>
        Public Property Ym As Integer
        ''' <summary>
        ''' 年度月数
        ''' </summary>
        Public Property ShoriMonth As Integer

        Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

    End Class

    ''' <summary>
    ''' ロード動作 
    ''' </summary>
    Private Sub CkrGetYm_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try
            ' Runs after the constructor has bound the rows, so Records already holds them when
            ' SelectRecord searches.
            Call SelectRecord()
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Windows内のボタンコントロール使用時　ダイアログクローズ動作
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick
        Try
            ' Closing is left to SetGridDataValue, which keeps this window open when the nested
            ' dialog is cancelled.
            Call SetGridDataValue()
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Windows内のボタンコントロール使用時　ダイアログクローズ動作
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick
        Try
            ' Setting DialogResult closes the modal window with False.
            DialogResult = False
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' 編集クリック時の処理 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BtnHenshu_Click(sender As Object, e As RoutedEventArgs) Handles btnHenshu.Click
        Try
            Call SetGridDataValueHenshu()
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            ' An error while editing also closes the dialog with False.
            DialogResult = False
        End Try
    End Sub

    ''' <summary>
    ''' ダブルクリック時の処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetGridDataValue()
        Dim sqlstr As String

        ' The active record, not a selection, decides the chosen row; with none the dialog closes
        ' with False.
        Dim dr As Infragistics.Windows.DataPresenter.DataRecord = xdgdDialog.ActiveRecord
        If Not IsNothing(dr) Then
            'OKが押された時は選択された行をリストへ
            IsShoriMonth = CkrFunc.CnvCInt(dr.Cells("ShoriMonth").Value, 0)
            IsYm = CkrFunc.CnvCInt(dr.Cells("Ym").Value, 0)
            IsDspYm = CkrFunc.CnvCStr(dr.Cells("YmDsp").Value, "")
            ' Every row built with Ym 0 carries this text, including the placeholder for month
            ' count 20.
            If IsDspYm = "未処理" Then
                'ダイアログの表示
                Dim dlg As New CkySetNewNendo(f_clsConKyu, IsCompCd, IsShoriMonth, IsShoriKbn)
                ' If the nested dialog is cancelled, DialogResult stays unset and this window
                ' remains open for another choice.
                If dlg.ShowDialog Then
                    IsYm = dlg.p_intSyoriYm
                    ' The label is recomputed from the kept month count; for example, the
                    ' placeholder row keeps IsShoriMonth 20 while IsYm takes the new value.
                    IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, IsShoriMonth, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)
                    DialogResult = True
                End If
            Else
                '年調
                If IsShoriKbn = 1 Then
                    ' The chosen row's month count, for example 40, becomes the company's 現在処理月;
                    ' both values are integers formatted into the statement.
                    sqlstr = String.Format("UPDATE SF001 SET 現在処理月 = {0} WHERE 会社コード={1} ", IsShoriMonth, IsCompCd)
                    f_clsConKyu.ExecuteNonQuery(sqlstr)
                End If
                DialogResult = True
            End If
        Else
            DialogResult = False
        End If
    End Sub
    ''' <summary>
    ''' 修正時の処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetGridDataValueHenshu()

        Dim dr As Infragistics.Windows.DataPresenter.DataRecord = xdgdDialog.ActiveRecord

        If Not IsNothing(dr) Then
            Me.IsShoriMonth = CkrFunc.CnvCInt(dr.Cells("ShoriMonth").Value, 0)
            Me.IsYm = CkrFunc.CnvCInt(dr.Cells("Ym").Value, 0)
            Me.IsDspYm = CkrFunc.CnvCStr(dr.Cells("YmDsp").Value, "")
            'ダイアログの表示
            Dim dlg As New CkySetNewNendo(f_clsConKyu, IsCompCd, IsShoriMonth, 1)
            If dlg.ShowDialog Then
                IsYm = dlg.p_intSyoriYm
                IsDspYm = CkrCmnFunc.GetKyuyoShoriYM(False, IsShoriMonth, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)
                DialogResult = True
            End If
        Else
            DialogResult = False
        End If
    End Sub

    ''' <summary>
    ''' 積み上げグリッドへ
    ''' </summary>
    Private Function SetDataBinding() As Boolean
        ' The query returns one row per matching SF010 month count together with all SF001 columns
        ' for the same company.
        Dim sqlstr As New System.Text.StringBuilder
        Dim strWhere As String = ""
        Dim ShoriMonth As Integer
        Dim strYM As String
        Dim intcnt As Integer
        Dim objGridData As New ObservableCollection(Of GridDataItems)
        Dim objData As GridDataItems
        Dim objDataZero As GridDataItems

        ' Kind 1 lists month counts 20, 40 and 60; any other kind lists only 20.
        If f_intNenchoKbn = 1 Then      '年調が入っている場合
            strWhere = "処理月数 IN(20,40,60) "
        Else
            strWhere = "処理月数 = 20 "
        End If

        ''処理年月はSF010から
        With sqlstr
            .AppendLine("SELECT")
            .AppendLine("処理月数")
            .AppendLine(",SF001.*")
            .AppendLine("FROM SF010")
            .AppendLine("LEFT JOIN SF001 ON SF010.会社コード = SF001.会社コード ")
            ' No line break follows, so the WHERE text runs straight into ORDER BY; the trailing
            ' space in strWhere keeps the two apart.
            .AppendFormat(" WHERE SF010.会社コード={0} AND {1}", IsCompCd, strWhere)

            .AppendLine("ORDER BY 処理月数")
        End With

        Try
            ' intcnt is 0 only before the first row is added, so the placeholder can be inserted
            ' at most once and only ahead of the first fetched row.
            intcnt = 0
            f_clsConKyu.Open()
            Using dr As System.Data.SqlClient.SqlDataReader = f_clsConKyu.ExecuteReader(sqlstr.ToString)
                If dr.HasRows Then
                    Do While dr.Read
                        ShoriMonth = CkrFunc.CnvCInt(dr("処理月数"), 0)
                        'ここで月数0を追加
                        If ShoriMonth <> 20 Then
                            If intcnt = 0 Then
                                objDataZero = New GridDataItems With {
                                    .ShoriMonth = 20
                                }
                                objDataZero.Ym = 0
                                objDataZero.YmDsp = "未処理"

                                objGridData.Add(objDataZero)
                                intcnt = intcnt + 1
                            End If
                        End If

                        ' The year-month is read from a column named after the month count, for
                        ' example 年度40 for 処理月数 40.
                        strYM = String.Format("年度{0}", ShoriMonth)

                        '任意月の年月を取得
                        objData = New GridDataItems With {
                            .ShoriMonth = ShoriMonth
                        }                   '年度月数
                        objData.Ym = CkrFunc.CnvCInt(dr(strYM), 0)                        'SF010
                        ' A value that CnvCInt turns into 0, using its 0 fallback, shows as "未処理";
                        ' any other value is labelled by GetKyuyoShoriYM for the month count.
                        If CkrFunc.CnvCInt(dr(strYM), 0) = 0 Then
                            objData.YmDsp = "未処理"
                        Else
                            objData.YmDsp = CkrCmnFunc.GetKyuyoShoriYM(False, ShoriMonth, CkrCmnFunc.ENM_MAKESHORIYM_MODE.Normal)
                        End If
                        objGridData.Add(objData)
                        intcnt = intcnt + 1
                    Loop
                    xdgdDialog.DataSource = objGridData

                Else    '処理年月が取得できない場合
                    ' With no rows, a single unprocessed row for 20 is still bound so a year can
                    ' be created from it; the constructor discards the False result.
                    ShoriMonth = 20
                    objDataZero = New GridDataItems With {
                                .ShoriMonth = 20
                                }
                    objDataZero.Ym = 0
                    objDataZero.YmDsp = "未処理"
                    objGridData.Add(objDataZero)
                    xdgdDialog.DataSource = objGridData
                    SetDataBinding = False
                    Exit Function
                End If
            End Using
        Finally
            ' Runs on every path, including the early Exit Function inside the Using block.
            f_clsConKyu.Close()
        End Try

        SetDataBinding = True

    End Function

    ''' <summary>
    ''' Activates the first row whose month count equals IsShoriMonth and scrolls it into view; a
    ''' month count of 0 or less goes straight to the first displayed record.
    ''' </summary>
    Private Sub SelectRecord()
        'データ選択処理
        If IsShoriMonth > 0 Then
            Dim findFlg As Boolean = False
            For i = 0 To xdgdDialog.Records.Count - 1
                ' Activates the first record whose ShoriMonth equals IsShoriMonth. If none matches,
                ' the first displayed record is used.
                If CkrFunc.CnvCInt(CType(xdgdDialog.Records(i), DataRecord).Cells("ShoriMonth").Value, 0).Equals(Me.IsShoriMonth) Then
                    xdgdDialog.ActiveRecord = xdgdDialog.Records(i)
                    xdgdDialog.Records(i).IsActive = True
                    xdgdDialog.BringRecordIntoView(xdgdDialog.Records(xdgdDialog.Records.Count - 1))
                    xdgdDialog.BringRecordIntoView(xdgdDialog.ActiveRecord)
                    findFlg = True
                    Exit For
                End If
            Next
            If Not findFlg Then
                Me.xdgdDialog.ExecuteCommand(DataPresenterCommands.RecordFirstDisplayed)
            End If

        Else
            Me.xdgdDialog.ExecuteCommand(DataPresenterCommands.RecordFirstDisplayed)
        End If

    End Sub

    ''' <summary>
    ''' SF000から年調区分を取得
    ''' </summary>
    ''' <param name="NenchoKbn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNenchoKbnSF000(ByRef NenchoKbn As Integer) As Boolean

        ' Reads 区分2 from the SF000 row with ID 1 into NenchoKbn, passing 0 to CnvCInt as the
        ' fallback. Returns True on success; on an error it shows the message, returns False and
        ' leaves NenchoKbn unchanged.
        Try
            Dim sqlstr As String = "SELECT 区分2 FROM SF000 WHERE ID=1"
            NenchoKbn = CkrFunc.CnvCInt(f_clsConKyu.ExecuteScaler(sqlstr), 0)
            GetNenchoKbnSF000 = True
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            GetNenchoKbnSF000 = False
        End Try

    End Function

End Class
