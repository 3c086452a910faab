' Stand-in for CKRBASELIBRARY's CkrCmnFunc, the maker's base library that no registry serves: the labels of processing months.
Imports System.Data.SqlClient

Public Class CkrCmnFunc
    Public Enum ENM_MAKESHORIYM_MODE
        Normal = 0
        YM_GENGO
    End Enum

    ''' <summary>
    ''' The kind of a grid row. The dialogs name the same modes in four ways.
    ''' </summary>
    Public Enum ENM_MAKESHORIYM_MODE_KY
        Normal = 0 : YMDkk1 = 0 : ShowNenUp = 0
        Shoyo = 3 : YMDkk2 = 3 : ShowGeppouUp = 3
        Suitei = 4 : YMDkk3 = 4 : ShowSuppouUp = 4
        Daikou = 5 : YMDsho1 = 5 : ShowNenRoman = 5
        Shoyo_Daikou = 7 : YMDsho2 = 7 : ShowGeppouRoman = 7
        Suitei_Daikou = 8 : YMDsho3 = 8 : ShowSuppouRoman = 8
        Nen = 9 : YMDzen = 9 : ShowNenDsp = 9
        Shoyo_Nen = 10 : YMDZzen = 10 : ShowNenDspZ = 10
        Suitei_Nen = 11 : YMDZZzen = 11 : ShowNenDspZZ = 11
        Yoteichu = 12
    End Enum

    ''' <summary>
    ''' The stored year and month of a processing month of the current company (the one that SF000
    ''' row ID 1 names) as era text: 年月n, or 年度n for 20, 40 and 60. "未処理" when it is 0.
    ''' </summary>
    Public Shared Function GetKyuyoShoriYM(blnFlg As Boolean, shoriMonth As Integer, Optional mode As ENM_MAKESHORIYM_MODE = ENM_MAKESHORIYM_MODE.Normal) As String
        Dim isNendo As Boolean = (shoriMonth Mod 20 = 0)
        Dim sql As String = String.Format("SELECT SF001.{0}{1} FROM SF001 INNER JOIN SF000 ON SF001.会社コード = SF000.現在処理会社コード WHERE SF000.ID = @id",
                                          If(isNendo, "年度", "年月"), shoriMonth)
        Dim value As Integer = CkrFunc.CnvCInt(New COMLIBRARY.DataConnection(CKRConnectionInfo.ConnectionStringKyu).ExecuteScaler(sql, New SqlParameter("@id", 1)))
        If value = 0 Then Return "未処理"
        Return If(isNendo, CkrFunc.ConvertDate.EraText(value * 10000 + 1231, "ggy年度"), CkrFunc.ConvertDate.convertEra(value * 100 + 1, ENM_GNEGO_CONV.ENM_EraNameAndTheYearOfTheEra, Nothing))
    End Function

    ''' <summary>
    ''' The grid's label: the kind that the mode names before GetKyuyoShoriYM's text.
    ''' </summary>
    Public Shared Function MakeShoriYmStringKy(shoriMonth As Integer, gengo As Object, mode As ENM_MAKESHORIYM_MODE_KY) As String
        Dim kind As String
        Select Case mode
            Case ENM_MAKESHORIYM_MODE_KY.Daikou, ENM_MAKESHORIYM_MODE_KY.Shoyo_Daikou, ENM_MAKESHORIYM_MODE_KY.Suitei_Daikou
                kind = "賞与"
            Case ENM_MAKESHORIYM_MODE_KY.Nen, ENM_MAKESHORIYM_MODE_KY.Shoyo_Nen, ENM_MAKESHORIYM_MODE_KY.Suitei_Nen
                kind = "年度"
            Case ENM_MAKESHORIYM_MODE_KY.Yoteichu
                kind = "翌年度"
            Case Else
                kind = "給与"
        End Select
        Return kind & " " & GetKyuyoShoriYM(False, shoriMonth)
    End Function

    Public Shared Function MakeShoriYmdStringKy(yyyymmdd As Integer) As String
        Return CkrFunc.ConvertDate.convertEra(yyyymmdd, ENM_GNEGO_CONV.ENM_EraNameAndTheYear, Nothing)
    End Function
End Class
