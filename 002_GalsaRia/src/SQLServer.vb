' Wraps ADO.NET access to SQL Server for derived classes: a subclass puts SQL text in cmdText,
' then calls Fill_DataSet or one of the Execute_* methods, which reopen the connection if it is
' closed and attach any open transaction. The connection and command are Shared, so every instance
' reuses the one connection made by Connect_SQLServer or handed in through Initial_Connection,
' while each instance keeps its own transaction and flags. Calls run as connect, optionally
' BEGIN_TRANS, commands, then COMMIT_TRANS or ROLLBACK_TRANS, and finally Disconnect_SQLServer.
' Most SQL errors are shown in a MessageBox and turned into a fallback return value rather than
' rethrown.
Option Compare Text

Imports System.Data.SqlClient

Public Class SQLServer

    Dim _strconn_sql As String = ""
    ''' <summary>
    ''' Shared, so one connection and one command serve all instances, and replacing them through
    ''' one instance changes them for every other.
    ''' </summary>
    Private Shared _conn_SQL As System.Data.SqlClient.SqlConnection
    Private Shared _cmd_SQL As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Per instance: only this instance's Execute_* and Fill_DataSet calls re-attach it to the
    ''' shared command.
    ''' </summary>
    Private _transaction As SqlTransaction
    Private _da As SqlDataAdapter
    Private _ds As DataSet
    Private _object As Object
    Private _record As Integer
    Private _HasConnection As Boolean = False
    Private _HasTransaction As Boolean = False
    Private _servername As String = "SQL"
    Private _databasename As String = "EU_P2"
    Private _userid As String = "sa"
    Private _password As String = "<password>"

    Protected dread As SqlDataReader
    ''' <summary>
    ''' SQL text run by Fill_DataSet and each Execute_* method; set it before every call.
    ''' </summary>
    Protected cmdText As String = ""
    Protected result As Boolean = False
    Protected record As Integer = 0

    ''' <summary>
    ''' Adopts a caller-supplied connection and command instead of Connect_SQLServer and binds the
    ''' command to that connection; it neither opens the connection nor sets HasConnection.
    ''' </summary>
    Protected Sub Initial_Connection(ByVal iConn As System.Data.SqlClient.SqlConnection, ByVal iCmd As System.Data.SqlClient.SqlCommand)
        _conn_SQL = iConn
        _cmd_SQL = iCmd
        _cmd_SQL.Connection = _conn_SQL
    End Sub
    Friend ReadOnly Property HasConnection() As Boolean
        Get
            Return _HasConnection
        End Get
    End Property
    Friend ReadOnly Property HasTransaction() As Boolean
        Get
            Return _HasTransaction
        End Get
    End Property
    Friend Shared ReadOnly Property Connection() As SqlConnection
        Get
            Return _conn_SQL
        End Get
    End Property
    Friend Shared ReadOnly Property Command() As SqlCommand
        Get
            Return _cmd_SQL
        End Get
    End Property
    Friend WriteOnly Property ServerName() As String
        Set(ByVal value As String)
            _servername = value
        End Set
    End Property
    Friend WriteOnly Property DatabaseName() As String
        Set(ByVal value As String)
            _databasename = value
        End Set
    End Property
    Friend WriteOnly Property UserId() As String
        Set(ByVal value As String)
            _userid = value
        End Set
    End Property
    Friend WriteOnly Property Password() As String
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Friend Function Connect_SQLServer(ByVal strConnection As String) As Boolean
        Try
            _strconn_sql = strConnection
            ' The old shared connection is disposed before it is replaced, and a fresh command is
            ' created; that command gets its connection later, inside each Execute_* method.
            If _conn_SQL IsNot Nothing Then _conn_SQL.Dispose()
            _conn_SQL = New SqlConnection
            _cmd_SQL = New SqlCommand
            With _conn_SQL
                .ConnectionString = _strconn_sql
                If .State = ConnectionState.Closed Then
                    .Open()
                End If
            End With
            _HasConnection = True
        Catch ex As SqlException
            MessageBox.Show(ex.Message, "Connect_SQLServer")
            _HasConnection = False
        End Try
        Return _HasConnection
    End Function
    ''' <summary>
    ''' Returns the connection flag as text, normally "False" after closing; the connection object
    ''' is kept so that ReOpen_SQL can open it again.
    ''' </summary>
    Friend Function Disconnect_SQLServer() As String
        Try
            With _conn_SQL
                If .State = ConnectionState.Open Then
                    .Close()
                End If
            End With
            _HasConnection = False
        Catch ex As SqlException
            MessageBox.Show(ex.Message, "Disconnect_SQLServer")
            _HasConnection = False
        End Try
        Return _HasConnection
    End Function
    ''' <summary>
    ''' Runs at the start of every query method, so a connection closed by Disconnect_SQLServer is
    ''' reopened with its stored string. Connect_SQLServer or Initial_Connection must have run
    ''' first, or the NullReferenceException is not caught here.
    ''' </summary>
    Private Function ReOpen_SQL() As Boolean
        Try
            With _conn_SQL
                If .State = ConnectionState.Closed Then
                    .Open()
                End If
            End With
            _HasConnection = True
        Catch ex As SqlException
            MessageBox.Show(ex.Message, "ReOpen_SQL")
            _HasConnection = False
        End Try
        Return _HasConnection
    End Function
    Protected Friend Sub BEGIN_TRANS()
        Try
            ' ReadCommitted means statements see only committed data from other sessions. Binding
            ' the transaction to the shared command covers the Execute_* calls; Fill_DataSet
            ' attaches it to its own adapter.
            _transaction = _conn_SQL.BeginTransaction(IsolationLevel.ReadCommitted)
            _cmd_SQL.Transaction = _transaction
            _HasTransaction = True
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_BEGIN_TRANS")
            _HasTransaction = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BEGIN_TRANS")
            _HasTransaction = False
        End Try
    End Sub
    Protected Friend Sub COMMIT_TRANS()
        Try
            ' The flag guard makes a commit without a transaction a no-op. If Commit throws, the
            ' flag and transaction stay set, so ROLLBACK_TRANS can still be called.
            If _HasTransaction = True Then
                _transaction.Commit()
                _transaction = Nothing
            End If
            _HasTransaction = False
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_COMMIT_TRANS")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMMIT_TRANS")
        End Try
    End Sub
    Protected Friend Sub ROLLBACK_TRANS()
        Try
            ' As with commit, a failed Rollback leaves the flag True and the transaction in place.
            If _HasTransaction Then
                _transaction.Rollback()
                _transaction = Nothing
            End If
            _HasTransaction = False
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_ROLLBACK_TRANS")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ROLLBACK_TRANS")
        End Try
    End Sub
    Protected Friend Function Fill_DataSet(ByRef dsData As DataSet, ByVal iTableName As String) As DataSet
        Try
            ReOpen_SQL()
            ' Each call builds a new adapter that wraps cmdText as its select command. It must
            ' join the open transaction, because ADO.NET refuses a command on a connection with a
            ' pending local transaction.
            _da = New SqlClient.SqlDataAdapter(cmdText, _conn_SQL)
            If _HasTransaction = True Then _da.SelectCommand.Transaction = _transaction
            ' With OverwriteChanges, rows whose primary key already exists in the table get both
            ' current and original values replaced from the database, and other rows are appended.
            ' Without a key, every fill appends.
            _da.FillLoadOption = LoadOption.OverwriteChanges
            _da.Fill(dsData, iTableName)
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, iTableName & " SQL_FillDataSet")
        End Try
        ' dsData is returned even after an error, holding whatever it already had.
        Return dsData
    End Function
    Protected Friend Function Execute_NonQuery() As Integer
        ' Blank or whitespace text returns -1 without touching the database, and a failed query
        ' also gives -1, so the two cases look the same to the caller.
        If cmdText.Trim = "" Then
            _record = -1
            Return _record
        End If
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            ' Rows affected, e.g. 3 for an UPDATE that matches three rows.
            _record = _cmd_SQL.ExecuteNonQuery()
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_Execute_NonQuery")
            _record = -1
        End Try
        Return _record
    End Function
    Protected Friend Function Execute_Reader() As SqlDataReader
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            ' SingleRow hints that only the first row is needed. The reader stays open on the
            ' shared connection, so the caller must close it before another command runs there,
            ' unless the connection string enables multiple active result sets.
            dread = _cmd_SQL.ExecuteReader(CommandBehavior.SingleRow)
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_Execute_Reader")
            dread = Nothing
        End Try
        Return dread
    End Function
    Protected Friend Function Execute_Scalar_String() As String
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            ' No row gives Nothing, and a failed query gives "" without a message, unlike the
            ' other scalar methods.
            _object = _cmd_SQL.ExecuteScalar()
        Catch sqlex As SqlException
            _object = ""
        End Try
        Return _object
    End Function
    Protected Friend Function Execute_Scalar_Integer() As Integer
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            _object = _cmd_SQL.ExecuteScalar()
            ' A NULL column value becomes Nothing, so it converts the same way as an empty result.
            If IsDBNull(_object) Then _object = Nothing
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_Execute_Scalar_Integer")
            _object = 0
        End Try
        ' Nothing converts to 0: an empty result gives 0, and so does a failed query, after its
        ' message.
        Return _object
    End Function
    Protected Friend Function Execute_Scalar_Double() As Double
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            _object = _cmd_SQL.ExecuteScalar()
            If IsDBNull(_object) Then _object = Nothing
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_Execute_Scalar_Double")
            _object = 0
        End Try
        ' Nothing and the fallback 0 both convert to 0.0, so NULL, no row and failure all return
        ' the same value.
        Return _object
    End Function
    Protected Friend Function Execute_Scalar_Date() As Date
        Try
            ReOpen_SQL()
            _cmd_SQL.Connection = _conn_SQL
            If _HasTransaction = True Then _cmd_SQL.Transaction = _transaction
            _cmd_SQL.CommandText = cmdText
            _object = _cmd_SQL.ExecuteScalar()
            If IsDBNull(_object) Then _object = Nothing
        Catch sqlex As SqlException
            MessageBox.Show(sqlex.Message, "SQL_Execute_Scalar_Date")
            _object = Nothing
        End Try
        ' Nothing converts to Date's default, midnight on 1 January of year 1, for NULL, no row or
        ' a failed query.
        Return _object
    End Function
    ''' <summary>
    ''' Builds a SQL string literal by doubling each single quote and wrapping the result in quotes,
    ''' so it's becomes 'it''s'.
    ''' </summary>
    Protected Function CSQ(ByVal Expresstion As String) As String
        Dim resultCSQ As String = Replace(Expresstion, "'", "''")
        resultCSQ = "'" & resultCSQ & "'"
        Return resultCSQ
    End Function
    Structure LOGON
        Friend ServerName As String
        Friend DatabaseName As String
        Friend UserID As String
        Friend Passward As String
    End Structure
End Class
