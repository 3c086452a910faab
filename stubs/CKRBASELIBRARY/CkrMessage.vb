' Stand-in for CKRBASELIBRARY's messages, the maker's base library that no registry serves: CkrMessage over WPF's MessageBox, CKRConnectionInfo and CkrInit.
Imports System.Windows

Public Class CkrMessage
    Public Shared Sub ShowErrorMessage(ex As Exception, Optional text As String = "")
        MessageBox.Show(If(text = "", ex.Message, text & vbCrLf & ex.Message), "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    Public Shared Sub ShowInfomation(text As String)
        MessageBox.Show(text, "情報", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' True when the user answers Yes; defaultYes picks the default button.
    ''' </summary>
    Public Shared Function IsShowMessageYesNo(text As String, Optional defaultYes As Boolean = True) As Boolean
        Return MessageBox.Show(text, "確認", MessageBoxButton.YesNo, MessageBoxImage.Question,
                               If(defaultYes, MessageBoxResult.Yes, MessageBoxResult.No)) = MessageBoxResult.Yes
    End Function
End Class

''' <summary>
''' The host program sets both connection strings at its start.
''' </summary>
Public Class CKRConnectionInfo
    Public Shared Property ConnectionStringKyu As String
    Public Shared Property ConnectionStringCom As String
End Class

Public Class CkrInit
End Class
