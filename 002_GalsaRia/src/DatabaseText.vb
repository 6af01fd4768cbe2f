Option Compare Text
Imports System.Data.OleDb
Public Class DatabaseText

    ''' <summary>
    ''' The constructor appends the database path straight after "Data Source =", so the path must
    ''' be complete as passed.
    ''' </summary>
    Private _strProvider As String = "Provider=Microsoft.Jet.oledb.4.0; Extended Properties=Text; Data Source ="
    Private _strConnection As String
    Public Property StrConnection() As String
        Get
            Return _strConnection
        End Get
        Set(ByVal Value As String)
            _strConnection = Value
        End Set
    End Property
    Protected _conn As OleDbConnection
    Public Property Connection() As OleDbConnection
        Get
            Return _conn
        End Get
        Set(ByVal Value As OleDbConnection)
            _conn = Value
        End Set
    End Property
    Protected cmd As New OleDbCommand
    Public Property Command() As OleDbCommand
        Get
            Return cmd
        End Get
        Set(ByVal Value As OleDbCommand)
            cmd = Value
        End Set
    End Property
    ''' <summary>
    ''' Tracks whether myTrans is live, so that BeginTrans, Commit and Rollback act at most once per
    ''' transaction.
    ''' </summary>
    Private _pendingtrans As Boolean = False
    Public Property PendingTrans() As Boolean
        Get
            Return _pendingtrans
        End Get
        Set(ByVal Value As Boolean)
            _pendingtrans = Value
        End Set
    End Property
    Private myTrans As OleDbTransaction
    Public Property Transaction() As OleDbTransaction
        Get
            Return myTrans
        End Get
        Set(ByVal Value As OleDbTransaction)
            myTrans = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the first call starts a transaction; later calls reuse it until Commit or Rollback
    ''' clears the flag. It is attached to cmd alone, so only commands run through cmd take part in
    ''' it.
    ''' </summary>
    Public Sub BeginTrans()
        If Not _pendingtrans Then
            myTrans = _conn.BeginTransaction(IsolationLevel.ReadCommitted)
            cmd.Transaction = myTrans
            _pendingtrans = True
        End If
    End Sub
    ''' <summary>
    ''' When nothing is pending, both Commit and Rollback do nothing, so calling either twice is
    ''' harmless.
    ''' </summary>
    Public Sub Commit()
        If _pendingtrans Then
            myTrans.Commit()
            _pendingtrans = False
            myTrans = Nothing
        End If
    End Sub
    Public Sub Rollback()
        If _pendingtrans Then
            myTrans.Rollback()
            _pendingtrans = False
            myTrans = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Leaves _conn as Nothing, so Connection must be set before BeginTrans, GetDataText or
    ''' CloseConnection is used.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Opens the connection at once. On failure it shows the message and then rethrows, so the
    ''' caller still gets the exception.
    ''' </summary>
    Public Sub New(ByVal iDatabasePath As String)
        Try
            _strConnection = _strProvider & iDatabasePath  'Ex iDatabasePath = "C:\DatabaseFolder\DatabaseFile"
            'Connecting To the Database Text
            _conn = New OleDbConnection(StrConnection)
            _conn.Open()
            cmd.Connection = _conn
            cmd.CommandType = CommandType.TableDirect
        Catch ex As Exception
            MessageBox.Show(ex.Message, "New DatabaseText")
            Throw
        End Try
    End Sub
    Public Function GetDataText(ByVal DBName As String) As DataSet
        Try
            Dim ds As New DataSet
            ' DBName goes straight into the SELECT and also names the DataTable inside the
            ' returned DataSet.
            Dim sql As String = "SELECT * FROM " & DBName
            ' The adapter uses _conn directly rather than cmd, so the TableDirect setting and any
            ' pending transaction on cmd do not apply to this read.
            Dim dataadapter As OleDbDataAdapter = New OleDbDataAdapter(sql, _conn)
            dataadapter.Fill(ds, DBName)
            Return ds
        Catch x As OleDbException
            MessageBox.Show("Could not read data from text!" _
            & Chr(13) & Chr(10) & x.Message, _
             "OleDB Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Both error branches return Nothing after the message, so callers must check for
            ' Nothing before they use the result.
            Return Nothing
        Catch e As Exception
            MessageBox.Show("Could not read data from text!" _
            & Chr(13) & Chr(10) & e.Message, _
            "Error", MessageBoxButtons.OK, _
             MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    Public Sub CloseConnection()
        _conn.Close()
    End Sub
End Class
