' Stand-in for COMLIBRARY, the maker's data access library that no registry serves: DataConnection over the framework's System.Data.SqlClient.
Imports System.Data.SqlClient

''' <summary>
''' One SQL Server connection. A command on a closed connection opens it for itself and closes it
''' after; while a transaction is open, every command joins it.
''' </summary>
Public Class DataConnection
    Private ReadOnly m_con As SqlConnection
    Private m_tran As SqlTransaction

    Public Sub New(connectionString As String)
        m_con = New SqlConnection(connectionString)
    End Sub

    Public Sub Open()
        If m_con.State = ConnectionState.Closed Then m_con.Open()
    End Sub

    Public Sub Close()
        If m_con.State <> ConnectionState.Closed Then m_con.Close()
    End Sub

    Public Sub BeginTransaction()
        m_tran = m_con.BeginTransaction()
    End Sub

    Public Sub CommitTransaction()
        m_tran.Commit()
        m_tran = Nothing
    End Sub

    ''' <summary>
    ''' Does nothing when no transaction is open, or when the server has already ended it.
    ''' </summary>
    Public Sub RollbackTransaction()
        If m_tran IsNot Nothing AndAlso m_tran.Connection IsNot Nothing Then m_tran.Rollback()
        m_tran = Nothing
    End Sub

    ''' <summary>
    ''' The caller opens the connection first and closes it after reading.
    ''' </summary>
    Public Function ExecuteReader(sql As String) As SqlDataReader
        Return New SqlCommand(sql, m_con, m_tran).ExecuteReader()
    End Function

    Public Function ExecuteNonQuery(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Return Run(sql, parameters, Function(cmd) cmd.ExecuteNonQuery())
    End Function

    Public Function ExecuteScaler(sql As String, ParamArray parameters() As SqlParameter) As Object
        Return Run(sql, parameters, Function(cmd) cmd.ExecuteScalar())
    End Function

    Public Function GetDataTable(sql As String) As DataTable
        Return GetTableSchema(sql, True)
    End Function

    ''' <summary>
    ''' The table with the columns that the query returns, and with its rows when withRows is True.
    ''' </summary>
    Public Function GetTableSchema(sql As String, withRows As Boolean) As DataTable
        Return Run(sql, {},
                   Function(cmd)
                       Dim dtb As New DataTable
                       Using adapter As New SqlDataAdapter(cmd)
                           If withRows Then adapter.Fill(dtb) Else adapter.FillSchema(dtb, SchemaType.Source)
                       End Using
                       Return dtb
                   End Function)
    End Function

    Private Function Run(Of T)(sql As String, parameters() As SqlParameter, work As Func(Of SqlCommand, T)) As T
        Dim opened As Boolean = (m_con.State = ConnectionState.Closed)
        If opened Then m_con.Open()
        Try
            Using cmd As New SqlCommand(sql, m_con, m_tran)
                cmd.Parameters.AddRange(parameters)
                Return work(cmd)
            End Using
        Finally
            If opened Then m_con.Close()
        End Try
    End Function
End Class
