' Stand-in for CKYBASELIBRARY, the maker's payroll library that no registry serves: CkyConst, and KysDb keeping only the SF001/SF010 bookkeeping that the dialogs read back.
Imports System.Data.SqlClient
Imports COMLIBRARY

''' <summary>
''' They equal the dialogs' ENM_SHORI_KBN and ENM_NENDO_KBN.
''' </summary>
Public Class CkyConst
    Public Const SHORI_KYUYO As Integer = 1
    Public Const SHORI_SHOYO As Integer = 2
    Public Const SHORI_ALL As Integer = 3
    Public Const HONNEN As Integer = 1
    Public Const ZENNEN As Integer = 2
    Public Const ZENZENNEN As Integer = 3
End Class

''' <summary>
''' Each function runs over the connection passed in, so it joins the caller's transaction, and
''' returns -1 on any exception. The per-employee history of the real library is not kept.
''' </summary>
Public Class KysDb
    ''' <summary>
    ''' 0 when SF010 holds the company's row for that month, 1 when not.
    ''' </summary>
    Public Shared Function CheckRirekiKaisha(con As DataConnection, compCode As Integer, shoriTuki As Integer) As Integer
        Try
            Return If(CInt(con.ExecuteScaler("SELECT COUNT(*) FROM SF010 WHERE 会社コード = @comp AND 処理月数 = @tuki", Keys(compCode, shoriTuki))) > 0, 0, 1)
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Creates the month: its SF010 row, with 月基準日数 and 作業日報締日 carried from month maeTuki,
    ''' and its SF001 year and pay date (年度n and 空きn for 20, 40 and 60). 2 when the row exists.
    ''' </summary>
    Public Shared Function SetRireki2(con As DataConnection, compCode As Integer, shoriTuki As Integer, syoriYm As Integer, shikyuYmd As Integer,
                                      nippoSYmd As Integer, nippoEYmd As Integer, maeTuki As Integer) As Integer
        Select Case CheckRirekiKaisha(con, compCode, shoriTuki)
            Case 0 : Return 2
            Case -1 : Return -1
        End Select
        Try
            con.ExecuteNonQuery("INSERT INTO SF010 (会社コード, 処理月数, 作業日報期間開始, 作業日報期間終了, 月基準日数, 作業日報締日) " &
                                "SELECT @comp, @tuki, @start, @end, ISNULL(MAX(月基準日数), 0), ISNULL(MAX(作業日報締日), 0) " &
                                "FROM SF010 WHERE 会社コード = @comp AND 処理月数 = @mae",
                                Keys(compCode, shoriTuki, New SqlParameter("@start", nippoSYmd), New SqlParameter("@end", nippoEYmd), New SqlParameter("@mae", maeTuki)))
            SetMonth(con, compCode, shoriTuki, syoriYm, shikyuYmd)
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes the month's SF010 row and zeroes its SF001 pair. kbn and shoKyuKbn choose the
    ''' per-employee history, which is not kept here.
    ''' </summary>
    Public Shared Function DelRireki(con As DataConnection, kbn As Integer, shoKyuKbn As Integer, compCode As Integer, shoriTuki As Integer) As Integer
        Try
            con.ExecuteNonQuery("DELETE FROM SF010 WHERE 会社コード = @comp AND 処理月数 = @tuki", Keys(compCode, shoriTuki))
            SetMonth(con, compCode, shoriTuki, 0, 0)
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The company's SF001.現在処理月.
    ''' </summary>
    Public Shared Function GetShoriTsuki(con As DataConnection, compCode As Integer) As Integer
        Try
            Return CInt(con.ExecuteScaler("SELECT 現在処理月 FROM SF001 WHERE 会社コード = @comp", New SqlParameter("@comp", compCode)))
        Catch
            Return -1
        End Try
    End Function

    Private Shared Sub SetMonth(con As DataConnection, compCode As Integer, shoriTuki As Integer, syoriYm As Integer, shikyuYmd As Integer)
        Dim isNendo As Boolean = (shoriTuki Mod 20 = 0)
        con.ExecuteNonQuery(String.Format("UPDATE SF001 SET {0}{2} = @ym, {1}{2} = @ymd WHERE 会社コード = @comp",
                                          If(isNendo, "年度", "年月"), If(isNendo, "空き", "支給年月日"), shoriTuki),
                            Keys(compCode, shoriTuki, New SqlParameter("@ym", syoriYm), New SqlParameter("@ymd", shikyuYmd)))
    End Sub

    Private Shared Function Keys(compCode As Integer, shoriTuki As Integer, ParamArray others() As SqlParameter) As SqlParameter()
        Return {New SqlParameter("@comp", compCode), New SqlParameter("@tuki", shoriTuki)}.Concat(others).ToArray()
    End Function
End Class

Public Class NippoShukei
End Class
