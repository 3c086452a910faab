Imports Xunit

''' <summary>
''' The data classes as CkySetNewYm.SetDataBinding and CkySetNewNendo.SetDataBinding fill them from
''' their queries.
''' </summary>
Public Class ClsSetNewYmMainTests
    ''' <summary>
    ''' Builds a one-row table of nine Integer columns that the values fill by position, so
    ''' arguments must keep this column order; the returned row stays in its table, so its column
    ''' names still resolve.
    ''' </summary>
    Private Shared Function MonthRow(ParamArray values() As Object) As DataRow
        Dim dtb As New DataTable
        For Each name As String In {"年月", "支給年月日", "前回給与年月", "作業日報期間開始", "作業日報期間終了",
                                    "賞与税計算用前回給与月数", "給与配賦対象月数", "給与賃金台帳累積回数", "月基準日数"}
            dtb.Columns.Add(name, GetType(Integer))
        Next
        Return dtb.Rows.Add(values)
    End Function

    <Fact>
    Public Sub StoredMonthFillsEveryValueAndBaseDaysInHundredths()
        Dim main As New ClsSetNewYmMain(MonthRow(202403, 20240325, 202402, 20240301, 20240331, 2, 3, 4, 2150))

        Assert.Equal(202403, main.SyoriYm)
        Assert.Equal(20240325, main.SikyuYmd)
        Assert.Equal(202402, main.ZenYm)
        Assert.Equal(20240301, main.NippoStYmd)
        Assert.Equal(20240331, main.NippoEdYmd)
        Assert.Equal(2, main.ZenTuki)
        Assert.Equal(3, main.SakuseiY)
        Assert.Equal(4, main.SakuseiMd)
        ' The last value, 2150 in 月基準日数, is read as hundredths of a day: 2150 / 100 gives 21.5.
        Assert.Equal(21.5D, main.KijyunDay)
    End Sub

    <Fact>
    Public Sub NendoRowGivesTheYear()
        Dim dtb As New DataTable
        dtb.Columns.Add("年度", GetType(Integer))

        ' A table with only the 年度 column is enough here, and 2024 comes back unchanged as SyoriY.
        Assert.Equal(2024, New ClsSetNewYmMainNencho(dtb.Rows.Add(2024)).SyoriY)
    End Sub
End Class
