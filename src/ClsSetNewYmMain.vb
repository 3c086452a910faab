' Holds values read from one DataRow as properties that can notify bound consumers through
' INotifyPropertyChanged. ClsSetNewYmMainNencho keeps a single year, while ClsSetNewYmMain keeps
' several year-month and date integers plus a decimal day count. Every setter goes through the
' class's private SetValue, which stores a value only when it differs from the current one.
' SetValue raises PropertyChanged only when the setter passes its trigger as True or leaves it at
' its default. Each constructor either sets zeros or reads named columns through CnvCInt, passing
' 0 as its second argument.
Imports System.ComponentModel
Imports CKRBASELIBRARY.CkrFunc
''' <summary>
''' SyoriY is this class's only property, and its setter passes False, so changing it never raises
''' PropertyChanged.
''' </summary>
Friend Class ClsSetNewYmMainNencho
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#Region "プロパティ定義"
    Private _SyoriY As Integer
    Public Property SyoriY() As Integer
        Get
            Return _SyoriY
        End Get
        Set(ValueY As Integer)
            SetValue(_SyoriY, ValueY, EqualityComparer(Of Integer).Default, False)
        End Set
    End Property
#End Region
    Public Sub New()
        SyoriY = 0
    End Sub
    Public Sub New(drw As DataRow)
        ' Indexing a DataRow by a column name its table lacks throws ArgumentException, so the row
        ' must carry "年度".
        SyoriY = CnvCInt(drw("年度"), 0)
    End Sub
    Public Sub SetValueInDataRow(ByRef drw As DataRow)
    End Sub
    Private Sub SetValue(Of T)(ByRef storage As T, newValue As T,
                        comparer As IEqualityComparer(Of T),
                        Optional raiseeventtrigger As Boolean = True,
                        <Runtime.CompilerServices.CallerMemberName> _
                        Optional propertyName As String = Nothing)
        ' Re-setting an equal value, such as 0 over 0, neither stores nor notifies.
        If Not comparer.Equals(storage, newValue) Then
            storage = newValue
            If raiseeventtrigger Then
                ' The compiler fills propertyName with the calling member's name, so each setter
                ' reports its own property name.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
        End If
    End Sub
End Class
Friend Class ClsSetNewYmMain
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#Region "プロパティ定義"
    Private _SakuseiY As Integer
    Public Property SakuseiY() As Integer
        Get
            Return _SakuseiY
        End Get
        Set(ValueY As Integer)
            ' SakuseiY, SakuseiMd, ZenTuki and ZenYm pass False and raise no PropertyChanged: the
            ' window writes them to its controls itself. The five bound properties raise it.
            SetValue(_SakuseiY, ValueY, EqualityComparer(Of Integer).Default, False)
        End Set
    End Property
    Private _SakuseiMd As Integer
    Public Property SakuseiMd() As Integer
        Get
            Return _SakuseiMd
        End Get
        Set(ValueMd As Integer)
            SetValue(_SakuseiMd, ValueMd, EqualityComparer(Of Integer).Default, False)
        End Set
    End Property
    Private _SyoriYm As Integer
    Public Property SyoriYm() As Integer
        Get
            Return _SyoriYm
        End Get
        Set(ValueYm As Integer)
            SetValue(_SyoriYm, ValueYm, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _SikyuYmd As Integer
    Public Property SikyuYmd() As Integer
        Get
            Return _SikyuYmd
        End Get
        Set(ValueYmd As Integer)
            SetValue(_SikyuYmd, ValueYmd, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _NippoStYmd As Integer
    Public Property NippoStYmd() As Integer
        Get
            Return _NippoStYmd
        End Get
        Set(ValueYmd As Integer)
            SetValue(_NippoStYmd, ValueYmd, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _NippoEdYmd As Integer
    Public Property NippoEdYmd() As Integer
        Get
            Return _NippoEdYmd
        End Get
        Set(ValueYmd As Integer)
            SetValue(_NippoEdYmd, ValueYmd, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _ZenTuki As Integer
    Public Property ZenTuki() As Integer
        Get
            Return _ZenTuki
        End Get
        Set(ValueMd As Integer)
            SetValue(_ZenTuki, ValueMd, EqualityComparer(Of Integer).Default, False)
        End Set
    End Property
    Private _ZenYm As Integer
    Public Property ZenYm() As Integer
        Get
            Return _ZenYm
        End Get
        Set(ValueYm As Integer)
            SetValue(_ZenYm, ValueYm, EqualityComparer(Of Integer).Default, False)
        End Set
    End Property
    Private _KijyunDay As Decimal
    Public Property KijyunDay() As Decimal
        Get
            Return _KijyunDay
        End Get
        Set(ValueDec As Decimal)
            SetValue(_KijyunDay, ValueDec, EqualityComparer(Of Decimal).Default)
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Each assignment writes 0 over a field that already holds 0, so SetValue stores and raises
    ''' nothing. SakuseiY and SakuseiMd are not set and keep their default of 0.
    ''' </summary>
    Public Sub New()
        SyoriYm = 0
        SikyuYmd = 0
        NippoStYmd = 0
        NippoEdYmd = 0
        ZenTuki = 0
        ZenYm = 0
        KijyunDay = 0
    End Sub
    ''' <summary>
    ''' No handler can be attached while the constructor runs, so any PropertyChanged raised for a
    ''' non-zero column reaches no one.
    ''' </summary>
    Public Sub New(drw As DataRow)
        SyoriYm = CnvCInt(drw("年月"), 0)
        SikyuYmd = CnvCInt(drw("支給年月日"), 0)
        NippoStYmd = CnvCInt(drw("作業日報期間開始"), 0)
        NippoEdYmd = CnvCInt(drw("作業日報期間終了"), 0)
        ZenTuki = CnvCInt(drw("賞与税計算用前回給与月数"), 0)
        ZenYm = CnvCInt(drw("前回給与年月"), 0)
        ' SakuseiY and SakuseiMd take the columns "給与配賦対象月数" and "給与賃金台帳累積回数", whose names do not
        ' match the property names.
        SakuseiY = CnvCInt(drw("給与配賦対象月数"), 0)
        SakuseiMd = CnvCInt(drw("給与賃金台帳累積回数"), 0)
        ' The column holds hundredths of a day, and Decimal.Divide keeps the fraction exactly: a
        ' stored 2150 becomes 21.5.
        KijyunDay = CnvCDec(Decimal.Divide(CnvCInt(drw("月基準日数"), 0), 100), 0)
    End Sub
    Public Sub SetValueInDataRow(ByRef drw As DataRow)
    End Sub
    ''' <summary>
    ''' This helper repeats the one in ClsSetNewYmMainNencho, because each class must raise its own
    ''' PropertyChanged event.
    ''' </summary>
    Private Sub SetValue(Of T)(ByRef storage As T, newValue As T,
                        comparer As IEqualityComparer(Of T),
                        Optional raiseeventtrigger As Boolean = True,
                        <Runtime.CompilerServices.CallerMemberName> _
                        Optional propertyName As String = Nothing)
        If Not comparer.Equals(storage, newValue) Then
            storage = newValue
            If raiseeventtrigger Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
        End If
    End Sub
End Class
