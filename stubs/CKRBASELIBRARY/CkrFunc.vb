' Stand-in for CKRBASELIBRARY's CkrFunc, the maker's base library that no registry serves: value conversion, radio buttons and Japanese era text.
Imports System.Globalization
Imports System.Windows.Controls

Public Enum ENM_GNEGO_CONV
    ENM_EraNameAndTheYearOfTheEra
    ENM_EraNameAndTheYear
End Enum

Public Module CkrFunc
    ''' <summary>
    ''' Nothing, DBNull or text that is no number give the default.
    ''' </summary>
    Public Function CnvCInt(value As Object, Optional defaultValue As Integer = 0) As Integer
        Return If(IsNumeric(value), CInt(value), defaultValue)
    End Function

    Public Function CnvCStr(value As Object, Optional defaultValue As String = "") As String
        Return If(value Is Nothing OrElse IsDBNull(value), defaultValue, Convert.ToString(value))
    End Function

    Public Function CnvCDec(value As Object, defaultValue As Decimal) As Decimal
        Return If(IsNumeric(value), CDec(value), defaultValue)
    End Function

    ''' <summary>
    ''' Checks the RadioButton in the panel named "rad" and the name of the enum member of that value.
    ''' </summary>
    Public Sub IsCheckedEnumValue(panel As Panel, enumType As Type, value As Integer)
        For Each rad As RadioButton In panel.Children.OfType(Of RadioButton)()
            If rad.Name = "rad" & [Enum].GetName(enumType, value) Then rad.IsChecked = True
        Next
    End Sub

    Public Class ConvertDate
        ''' <summary>
        ''' A yyyymmdd date as era text: era, year and month, or with ENM_EraNameAndTheYear also the
        ''' day. A value that is no date, such as 0 or one whose month is 0, gives "".
        ''' </summary>
        Public Shared Function convertEra(yyyymmdd As Integer, mode As ENM_GNEGO_CONV, con As COMLIBRARY.DataConnection) As String
            Return EraText(yyyymmdd, If(mode = ENM_GNEGO_CONV.ENM_EraNameAndTheYear, "ggy年M月d日", "ggy年M月"))
        End Function

        Friend Shared Function EraText(yyyymmdd As Integer, format As String) As String
            If yyyymmdd \ 100 Mod 100 = 0 Then Return ""
            Dim culture As New CultureInfo("ja-JP")
            culture.DateTimeFormat.Calendar = New JapaneseCalendar()
            Return New Date(yyyymmdd \ 10000, yyyymmdd \ 100 Mod 100, yyyymmdd Mod 100).ToString(format, culture)
        End Function
    End Class
End Module
