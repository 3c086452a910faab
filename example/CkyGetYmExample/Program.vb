' Example host: opens one CKYGETYM dialog as the payroll program does and prints what it hands back (Windows, SQL Server).
Imports System.Windows
Imports CKRBASELIBRARY
Imports CKYGETYM

Module Program
    ''' <summary>
    ''' Arguments: the dialog's name, the salary and the common connection string, the company code
    ''' and the processing month.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        Dim app As New Application
        app.Resources.MergedDictionaries.Add(New ResourceDictionary With {.Source = New Uri("pack://application:,,,/CKRCOMCONTROL;component/Styles.xaml")})
        CKRConnectionInfo.ConnectionStringKyu = args(1)
        CKRConnectionInfo.ConnectionStringCom = args(2)
        Dim compCd As Integer = CInt(args(3))
        Dim shoriMonth As Integer = CInt(args(4))

        Dim dlg As Window
        Select Case args(0)
            Case "CkyGetYm" : dlg = New CKYGETYM.CkyGetYm(compCd, shoriMonth)
            Case "CkyGetYmNippo" : dlg = New CkyGetYmNippo(compCd, shoriMonth)
            Case "CkyGetYmJidoSiwake" : dlg = New CkyGetYmJidoSiwake(compCd, shoriMonth)
            Case "CkyGetYmKeisan" : dlg = New CkyGetYmKeisan(compCd, shoriMonth)
            Case "CkyGetZengetuKazei" : dlg = New CkyGetZengetuKazei(compCd, shoriMonth)
            Case "CkyGetYmNencho" : dlg = New CkyGetYmNencho(compCd, shoriMonth)
            Case "CkySetNewYm" : dlg = New CkySetNewYm(New COMLIBRARY.DataConnection(args(1)), compCd, shoriMonth)
            Case "CkySetNewNendo" : dlg = New CkySetNewNendo(New COMLIBRARY.DataConnection(args(1)), compCd, shoriMonth)
            Case Else
                Console.WriteLine("No dialog named " & args(0))
                Return
        End Select

        Console.WriteLine("DialogResult = {0}", dlg.ShowDialog())
        For Each prop As Reflection.PropertyInfo In dlg.GetType().GetProperties()
            If prop.DeclaringType Is dlg.GetType() AndAlso (prop.Name.StartsWith("Is") OrElse prop.Name.StartsWith("p_")) Then
                Console.WriteLine("{0} = {1}", prop.Name, prop.GetValue(dlg))
            End If
        Next
    End Sub
End Module
