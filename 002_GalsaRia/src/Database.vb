' Runs SQL through one ODBC connection, command and transaction that every instance shares,
' because those fields are Shared. Derived classes put SQL in cmdText, or pass it to an overload
' that copies it there, then call a Fill, Execute or Scalar method. Each of these rewrites some
' function names for the MySQL driver, makes sure the connection is open, attaches the transaction
' when flagged, and runs the command. Open_Connection must run first, because it creates the
' shared connection and command. Errors are caught and reported as False, -1 or a leftover value
' rather than thrown. Option Compare Text makes = on strings ignore case, but String.Replace still
' matches case exactly.
Option Compare Text

Public Class Database
    ''' <summary>
    ''' These four are Shared, so a connection, transaction or adapter set by one instance is the
    ''' one every other instance uses. The per-instance flags below are not shared, so another
    ''' instance will not see a transaction begun here as flagged.
    ''' </summary>
    Private Shared _Odbc_Trans As Odbc.OdbcTransaction
    Private Shared _Odbc_Conn As Odbc.OdbcConnection
    Private Shared _Odbc_Cmd As Odbc.OdbcCommand
    Private Shared _Odbc_Da As Odbc.OdbcDataAdapter
    ''' <summary>
    ''' Holds the reader from the last Execute_Reader or Execute_Reader_ODBC call. The caller reads
    ''' it and must close it before the shared command can run again.
    ''' </summary>
    Protected Odbc_Dr As Odbc.OdbcDataReader

    Private _ConnectionString As String
    Private _Exist_Transaction As Boolean
    Private _Exist_Connection As Boolean
    Private _Ds As DataSet
    ''' <summary>
    ''' Shared by all the scalar methods. A failed call leaves the previous call's value here, and
    ''' that value is returned, converted to the new return type.
    ''' </summary>
    Private _Object As Object
    ''' <summary>
    ''' Row count from the last non-query, or -1 for empty SQL. Some failure paths set it to -1 and
    ''' some leave the earlier value.
    ''' </summary>
    Private _Record As Integer

    Protected Const UID = "dba"
    Protected Const PWD = "YOUR_PASSWORD"

#Region "***** GetSet *****"
    Protected Friend ReadOnly Property Exist_Connection() As Boolean
        Get
            Return _Exist_Connection
        End Get
    End Property

    Protected Friend Property ODBC_Connection() As Odbc.OdbcConnection
        Get
            Return _Odbc_Conn
        End Get
        Set(ByVal Value As Odbc.OdbcConnection)
            _Odbc_Conn = Value
        End Set
    End Property

    Protected Friend Property ODBC_Command() As Odbc.OdbcCommand
        Get
            Return _Odbc_Cmd
        End Get
        Set(ByVal Value As Odbc.OdbcCommand)
            _Odbc_Cmd = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the shared connection directly, so it raises NullReferenceException if Open_Connection
    ''' has never run.
    ''' </summary>
    Protected Friend ReadOnly Property ConnectionState() As Data.ConnectionState
        Get
            Return _Odbc_Conn.State
        End Get
    End Property

    ''' <summary>
    ''' Instance flag that decides whether the Fill, Execute and Scalar methods attach _Odbc_Trans
    ''' to the command. COMMIT_TRANS and ROLLBACK_TRANS act only when it is True.
    ''' </summary>
    Protected Friend Property Exist_Transaction() As Boolean
        Get
            Return _Exist_Transaction
        End Get
        Set(ByVal Value As Boolean)
            _Exist_Transaction = Value
        End Set
    End Property

    Protected Friend Property ODBC_Transaction() As Odbc.OdbcTransaction
        Get
            Return _Odbc_Trans
        End Get
        Set(ByVal Value As Odbc.OdbcTransaction)
            _Odbc_Trans = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Replaces any earlier connection with a new one, and also replaces the shared command. A
    ''' command handed out earlier through ODBC_Command is therefore no longer the one the execute
    ''' methods use. Returns True only when Open succeeds. Failures show a message box and return
    ''' False.
    ''' </summary>
    Protected Friend Function Open_Connection() As Boolean
        Try
            ' Disposing the old connection before replacing it releases its driver handle. Without
            ' this, each reopen would leave the previous connection alive until garbage
            ' collection.
            If _Odbc_Conn IsNot Nothing Then _Odbc_Conn.Dispose()
            _Odbc_Conn = New Odbc.OdbcConnection
            _Odbc_Cmd = New Odbc.OdbcCommand
            With _Odbc_Conn
                If .State = Data.ConnectionState.Open Then .Close()
                ' The connection string comes from LANRERO, not from the _ConnectionString field.
                .ConnectionString = LANRERO.ConnectionString
                ' Gives up opening after 3 seconds, so an unreachable server goes to the catch
                ' quickly.
                .ConnectionTimeout = 3
                .Open()
            End With
            ' Blocks the calling thread for one second after every successful open.
            Threading.Thread.Sleep(1000)
            _Exist_Connection = True '*** Connection is open
        Catch ex_ODBC As Odbc.OdbcException
            _Exist_Connection = False '*** Connection is close
            MessageBox.Show(ex_ODBC.Message, "ODBC-Open_Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex_ As Exception
            _Exist_Connection = False '*** Connection is close
            MessageBox.Show(ex_.Message, "Open_Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return _Exist_Connection
    End Function

    ''' <summary>
    ''' Returns False in every path, including success, so the return value cannot tell whether the
    ''' close worked. If the connection was never created, the NullReferenceException is caught by
    ''' the general handler and shown.
    ''' </summary>
    Protected Friend Function Close_Connection() As Boolean
        Try
            With _Odbc_Conn
                If .State = Data.ConnectionState.Open Then .Close()
            End With
            _Exist_Connection = False '*** Connection is close
        Catch ex_ODBC As Odbc.OdbcException
            _Exist_Connection = False '*** Connection is close
            MessageBox.Show(ex_ODBC.Message, "ODBC-Close_Connection")
        Catch ex_ As Exception
            _Exist_Connection = False '*** Connection is close
            MessageBox.Show(ex_.Message, "Close_Connection")
        End Try
        Return _Exist_Connection
    End Function

    ''' <summary>
    ''' The connection must already be open, or BeginTransaction raises and the flag stays False.
    ''' The transaction is also put on the shared command. Nothing in this class clears that again;
    ''' only Open_Connection replaces the command.
    ''' </summary>
    Protected Friend Sub BEGIN_TRANS()
        Try
            _Odbc_Trans = _Odbc_Conn.BeginTransaction(Data.IsolationLevel.ReadCommitted)
            _Odbc_Cmd.Transaction = _Odbc_Trans
            _Exist_Transaction = True
        Catch ex_ODBC As Odbc.OdbcException
            _Exist_Transaction = False
            MessageBox.Show(ex_ODBC.Message, "ODBC_BEGIN_TRANS")
        Catch ex_ As Exception
            _Exist_Transaction = False
            MessageBox.Show(ex_.Message, "BEGIN_TRANS")
        End Try
    End Sub

    ''' <summary>
    ''' Commits only when Use_Connection_Type is ODBC; for any other type the flag is still cleared
    ''' and nothing is committed. If Commit raises, the flag is left True, so a later ROLLBACK_TRANS
    ''' will still try to roll back.
    ''' </summary>
    Protected Friend Sub COMMIT_TRANS()
        Try
            If _Exist_Transaction = True Then
                Select Case LANRERO.Use_Connection_Type.ToUpper
                    Case "ODBC"
                        _Odbc_Trans.Commit()
                        _Odbc_Trans = Nothing
                End Select
            End If
            _Exist_Transaction = False
        Catch ex_ODBC As Odbc.OdbcException
            MessageBox.Show(ex_ODBC.Message, "ODBC-COMMIT_TRANS")
        Catch ex_ As Exception
            MessageBox.Show(ex_.Message, "COMMIT_TRANS")
        End Try
    End Sub

    ''' <summary>
    ''' As with commit, a failing Rollback leaves _Exist_Transaction True and _Odbc_Trans set. Only
    ''' success clears both.
    ''' </summary>
    Protected Friend Sub ROLLBACK_TRANS()
        Try
            If _Exist_Transaction = True Then
                _Odbc_Trans.Rollback()
                _Odbc_Trans = Nothing
            End If
            _Exist_Transaction = False
        Catch ex_ODBC As Odbc.OdbcException
            MessageBox.Show(ex_ODBC.Message, "ODBC-ROLLBACK_TRANS")
        Catch ex_ As Exception
            MessageBox.Show(ex_.Message, "ROLLBACK_TRANS")
        End Try
    End Sub

    ''' <summary>
    ''' Pending SQL for the parameterless methods. Each call rewrites it in place, so after a call
    ''' it holds the driver-adjusted text, not what the caller wrote.
    ''' </summary>
    Protected cmdText As String = ""
    Protected result As Boolean = False
    Protected recordAffect As Integer = 0
    ''' <summary>
    ''' Last error text set by Return_Error_Database. Only the parameterless Execute_NonQuery clears
    ''' it before running.
    ''' </summary>
    Protected _ERR_MSG As String


    ''' <summary>
    ''' Runs cmdText and loads the rows into dsData under the table name iTableName. Returns True on
    ''' success. On failure it returns False and leaves the message in _ERR_MSG.
    ''' </summary>
    Protected Function Fill_DataSet(ByRef dsData As DataSet, ByVal iTableName As String) As Boolean
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                ' The replacement matches case exactly, so only the uppercase ISNULL becomes
                ' IFNULL.
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            ' Re_Connect_Login does not reopen anything. With auto-reconnect off,
                            ' the connection stays closed when the adapter runs.
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    ' Each call reattaches the transaction, because the shared command may have
                    ' been used by an instance whose flag is off.
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Odbc_Da = New Odbc.OdbcDataAdapter(_Odbc_Cmd)
                    ' OverwriteChanges replaces both current and original values of rows whose
                    ' primary key matches. Refilling the same table therefore discards local edits
                    ' to those rows.
                    _Odbc_Da.FillLoadOption = LoadOption.OverwriteChanges

                    ' Fill creates the named table in dsData if it is missing, or adds rows to the
                    ' existing one.
                    _Odbc_Da.Fill(dsData, iTableName)
            End Select
            result = True
        Catch ex_ As Exception
            result = False
            ' Return_Error_Database returns False in every path, so this retry is not reached.
            If Return_Error_Database(ex_, Err) = True Then
                Fill_DataSet(dsData, iTableName)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same as the other overload, except that it first stores iCmdText in cmdText and makes no
    ''' retry on failure.
    ''' </summary>
    Protected Function Fill_DataSet(ByRef dsData As DataSet, ByVal iCmdText As String, ByVal iTableName As String) As Boolean
        Try
            cmdText = iCmdText
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Odbc_Da = New Odbc.OdbcDataAdapter(_Odbc_Cmd)
                    _Odbc_Da.FillLoadOption = LoadOption.OverwriteChanges

                    _Odbc_Da.Fill(dsData, iTableName)
            End Select
            result = True
        Catch ex_ As Exception
            result = False
            Return_Error_Database(ex_, Err)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fills the caller's DataTable, not a DataSet. dtData must already be created, or Fill raises
    ''' and the method returns False.
    ''' </summary>
    Protected Function Fill_DataTable(ByRef dtData As DataTable, ByVal iTableName As String) As Boolean
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Odbc_Da = New Odbc.OdbcDataAdapter(_Odbc_Cmd)
                    _Odbc_Da.FillLoadOption = LoadOption.OverwriteChanges
                    _Odbc_Da.Fill(dtData)
                    ' The name is applied after the fill, so it replaces whatever name the table
                    ' had before.
                    dtData.TableName = iTableName
            End Select
            result = True
        Catch ex_ As Exception
            result = False
            Return_Error_Database(ex_, Err)
        End Try
        Return result
    End Function

    Protected Function Fill_DataTable(ByRef dtData As DataTable, ByVal iCmdText As String, ByVal iTableName As String) As Boolean
        Try
            cmdText = iCmdText
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Odbc_Da = New Odbc.OdbcDataAdapter(_Odbc_Cmd)
                    _Odbc_Da.FillLoadOption = LoadOption.OverwriteChanges
                    _Odbc_Da.Fill(dtData)
                    dtData.TableName = iTableName
            End Select
            result = True
        Catch ex_ As Exception
            result = False
            Return_Error_Database(ex_, Err)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Runs cmdText as a stored procedure name and returns the affected row count. Empty or blank
    ''' SQL returns -1 without touching the database. On an error, _Record is not reset, so the
    ''' value returned is whatever the previous call left there.
    ''' </summary>
    Protected Function Execute_NonQuery_PROC() As Integer
        If cmdText.Trim = "" Then
            _Record = -1
            Return _Record
        End If

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If


        ' GETDATE is replaced in three casings because Replace matches case exactly. A mixed form
        ' such as Getdate() passes through unchanged.
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("GETDATE()", "NOW()")
                cmdText = cmdText.Replace("getdate()", "NOW()")
                cmdText = cmdText.Replace("GetDate()", "NOW()")
            End If

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    ' CommandType is set on the shared command for this call and set back to Text
                    ' when the call ends.
                    _Odbc_Cmd.CommandType = CommandType.StoredProcedure
                    _Odbc_Cmd.CommandText = cmdText

                    '*****
                    _Record = _Odbc_Cmd.ExecuteNonQuery()
            End Select
        Catch ex_ As Exception
            Return_Error_Database(ex_, Err)
        Finally
            If _Odbc_Cmd IsNot Nothing Then _Odbc_Cmd.CommandType = CommandType.Text
        End Try
        Return _Record
    End Function

    ''' <summary>
    ''' Clears _ERR_MSG first, so after the call an empty _ERR_MSG means no error was recorded.
    ''' Returns the affected row count, or -1 for blank SQL or any failure.
    ''' </summary>
    Protected Function Execute_NonQuery() As Integer
        _ERR_MSG = ""
        If cmdText.Trim = "" Then
            _Record = -1
            Return _Record
        End If

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
            cmdText = cmdText.Replace("GETDATE()", "NOW()")
            cmdText = cmdText.Replace("getdate()", "NOW()")
            cmdText = cmdText.Replace("GetDate()", "NOW()")

            ' Puts backquotes around Limit, which MySQL reserves as a keyword, while keeping
            ' CreditLimit untouched. Trace for "SET Limit=5, CreditLimit=9": step 1 gives "SET
            ' Limit=5, CreditXXX=9"; step 2 removes any existing quotes so they are not doubled;
            ' step 3 gives "SET `Limit`=5, CreditXXX=9"; step 4 gives "SET `Limit`=5,
            ' CreditLimit=9". Matching is by exact-case substring, so Limit inside any other name
            ' is quoted too.
            cmdText = cmdText.Replace("CreditLimit", "CreditXXX")
            cmdText = cmdText.Replace("`Limit`", "Limit")
            cmdText = cmdText.Replace("Limit", "`Limit`")
            cmdText = cmdText.Replace("CreditXXX", "CreditLimit")
        End If

        Try
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Record = _Odbc_Cmd.ExecuteNonQuery()
            End Select
        Catch ex_ As Exception
            _Record = -1
            If Return_Error_Database(ex_, Err) = True Then
                Execute_NonQuery()
            End If
        End Try
        Return _Record
    End Function


    ''' <summary>
    ''' Same as Execute_NonQuery, except that it neither clears _ERR_MSG nor applies the Limit
    ''' quoting.
    ''' </summary>
    Protected Function Execute_NonQuery_NoMSG() As Integer
        If cmdText.Trim = "" Then
            _Record = -1
            Return _Record
        End If

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If

        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("GETDATE()", "NOW()")
                cmdText = cmdText.Replace("getdate()", "NOW()")
                cmdText = cmdText.Replace("GetDate()", "NOW()")
            End If

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Record = _Odbc_Cmd.ExecuteNonQuery()
            End Select
        Catch ex_ As Exception
            _Record = -1
            If Return_Error_Database(ex_, Err) = True Then
                Execute_NonQuery_NoMSG()
            End If
        End Try
        Return _Record
    End Function

    ''' <summary>
    ''' Opens a reader limited to a single row. It does not close a previous Odbc_Dr first, so a
    ''' reader still open on the shared command makes this call fail. On failure it returns the
    ''' earlier reader held in Odbc_Dr.
    ''' </summary>
    Protected Function Execute_Reader_ODBC() As Odbc.OdbcDataReader
        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If
        Try
            If _Odbc_Conn.State = ConnectionState.Closed Then
                If LANRERO.ReConnectDatabase_Auto = True Then
                    _Odbc_Conn.Open()
                Else
                    Re_Connect_Login(Nothing, Nothing)
                End If
            End If
            _Odbc_Cmd.Connection = _Odbc_Conn
            If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
            _Odbc_Cmd.CommandText = cmdText
            Odbc_Dr = _Odbc_Cmd.ExecuteReader(CommandBehavior.SingleRow)
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Reader_ODBC()
            End If
        End Try
        Return Odbc_Dr
    End Function

    ''' <summary>
    ''' Same as Execute_Reader_ODBC, but it closes the previous reader first and leaves the result
    ''' in Odbc_Dr instead of returning it.
    ''' </summary>
    Protected Sub Execute_Reader()
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    Try
                        ' Errors from Close are ignored, so a first call with no reader yet, or
                        ' with a reader already closed, goes on to execute.
                        Odbc_Dr.Close()
                    Catch ex_ As Exception

                    End Try
                    Odbc_Dr = _Odbc_Cmd.ExecuteReader(CommandBehavior.SingleRow)
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Reader()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Passes the first column of the first row through CV.String into _Object and returns it as a
    ''' String. On failure, the value left by an earlier scalar call is returned.
    ''' </summary>
    Protected Function Execute_Scalar_String() As String
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    ' ExecuteScalar gives Nothing when the query returns no rows. What reaches
                    ' _Object is whatever CV.String makes of that.
                    _Object = CV.String(_Odbc_Cmd.ExecuteScalar)
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Scalar_String()
            End If
        End Try
        Return _Object
    End Function

    Protected Function Execute_Scalar_Integer() As Integer
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = CV.Integer(_Odbc_Cmd.ExecuteScalar)
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Scalar_Integer()
            End If
        End Try
        Return _Object
    End Function

    ''' <summary>
    ''' Unlike the other scalar methods, its catch calls Re_Connect_Login instead of
    ''' Return_Error_Database, so _ERR_MSG is not updated when it fails.
    ''' </summary>
    Protected Function Execute_Scalar_Long() As Long
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = CV.Long(_Odbc_Cmd.ExecuteScalar)
            End Select
        Catch ex_ As Exception
            If Re_Connect_Login(ex_, Err) = True Then
                Execute_Scalar_Long()
            End If
        End Try
        Return _Object
    End Function

    Protected Function Execute_Scalar_Double() As Double
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
                ' Also replaces lowercase isnull. This is the only method that does, so other
                ' casings still reach MySQL unchanged.
                cmdText = cmdText.Replace("isnull", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = CV.Double(_Odbc_Cmd.ExecuteScalar)
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Scalar_Double()
            End If
        End Try
        Return _Object
    End Function

    ''' <summary>
    ''' Goes through CV.Date and returns _Object as a Date. If _Object still holds a value of
    ''' another type from an earlier scalar call, that conversion is attempted when a failure
    ''' returns it.
    ''' </summary>
    Protected Function Execute_Scalar_Date() As Date
        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("ISNULL", "IFNULL")
            End If
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = CV.Date(_Odbc_Cmd.ExecuteScalar)
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Scalar_Date()
            End If
        End Try
        Return _Object
    End Function

    ''' <summary>
    ''' Copies iCmdText into cmdText, so a later parameterless call runs the same procedure. The
    ''' Finally block puts the shared command back to Text even when execution raises, so later SQL
    ''' calls are not treated as procedure names.
    ''' </summary>
    Protected Function Execute_NonQuery_PROC(ByVal iCmdText As String) As Integer
        cmdText = iCmdText
        If cmdText.Trim = "" Then
            _Record = -1
            Return _Record
        End If

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If

        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("GETDATE()", "NOW()")
                cmdText = cmdText.Replace("getdate()", "NOW()")
                cmdText = cmdText.Replace("GetDate()", "NOW()")
            End If

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandType = CommandType.StoredProcedure
                    _Odbc_Cmd.CommandText = cmdText

                    '*****
                    _Record = _Odbc_Cmd.ExecuteNonQuery()
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_NonQuery_PROC()
            End If
        Finally
            If _Odbc_Cmd IsNot Nothing Then _Odbc_Cmd.CommandType = CommandType.Text
        End Try
        Return _Record
    End Function

    ''' <summary>
    ''' Stores iCmdText and runs it like the parameterless Execute_NonQuery, but it does not clear
    ''' _ERR_MSG and does not quote Limit. It returns -1 on failure.
    ''' </summary>
    Protected Function Execute_NonQuery(ByVal iCmdText As String) As Integer
        cmdText = iCmdText
        If cmdText.Trim = "" Then
            _Record = -1
            Return _Record
        End If

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If

        Try
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = cmdText.Replace("GETDATE()", "NOW()")
                cmdText = cmdText.Replace("getdate()", "NOW()")
                cmdText = cmdText.Replace("GetDate()", "NOW()")
            End If

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    '*****
                    _Record = _Odbc_Cmd.ExecuteNonQuery()
            End Select
        Catch ex_ As Exception
            _Record = -1
            If Return_Error_Database(ex_, Err) = True Then
                Execute_NonQuery()
            End If
        End Try
        Return _Record
    End Function

    ''' <summary>
    ''' Looks for a state code at the start of the inner exception's message, records the error text
    ''' in _ERR_MSG, and returns False in every path. Explicit returns give False, and reaching End
    ''' Function gives the default False. For an inner message "ERROR [08S01] [drv] text", splitting
    ''' on "] [" gives "ERROR [08S01" first. Splitting that on " [" and taking index 1 gives
    ''' "08S01".
    ''' </summary>
    Protected Function Return_Error_Database(ByVal ex_ As Exception, ByVal Err_ As ErrObject) As Boolean
        Dim ErrMessage As String = ""
        Try
            If ex_.InnerException Is Nothing = False Then
                Dim arrTmp() As String

                arrTmp = Split(ex_.InnerException.Message, "] [")

                If arrTmp.Length > 0 Then
                    ' If the first piece has no " [", index 1 does not exist. The error goes to
                    ' the inner catch, which shows a message box, and then _ERR_MSG is set below.
                    ErrMessage = Split(arrTmp(0), " [")(1)
                    ' For this code, the message is saved and the method returns early. The
                    ' general assignment below would store the same text anyway.
                    If ErrMessage = "08S01" Then
                        _ERR_MSG = ex_.Message + vbNewLine + ex_.InnerException.Message
                        Dim _result As Boolean = False
                        Return _result
                    End If
                End If
            End If
        Catch ex_in As Exception
            MessageBox.Show(ex_in.Message, "Return_Error_Database")
        End Try

        ' Exceptions with no inner exception are never parsed. Only their own message is kept.
        If ex_.InnerException Is Nothing = False Then
            _ERR_MSG = ex_.Message + vbNewLine + ex_.InnerException.Message
        Else
            _ERR_MSG = ex_.Message
        End If
    End Function

    ''' <summary>
    ''' Its body only sets the result to False, so it returns False in every path and does not
    ''' reconnect. Callers that retry on True never retry, and callers that use it on a closed
    ''' connection go on with the connection still closed.
    ''' </summary>
    Protected Function Re_Connect_Login(ByVal ex_ As Exception, ByVal Err_ As ErrObject) As Boolean
        Dim _result As Boolean = False
        Dim arrTmp() As String
        Try
            _result = False
        Catch ex_in As Exception
            MessageBox.Show(ex_in.Message, "Return_Error_Database")
        End Try
        Return _result
    End Function

    ''' <summary>
    ''' Stores iCmdText and opens a single-row reader like the parameterless overload. It does not
    ''' close an earlier reader, and on failure it returns the earlier Odbc_Dr.
    ''' </summary>
    Protected Function Execute_Reader_ODBC(ByVal iCmdText As String) As Odbc.OdbcDataReader
        cmdText = iCmdText

        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If

        Try
            If _Odbc_Conn.State = ConnectionState.Closed Then
                If LANRERO.ReConnectDatabase_Auto = True Then
                    _Odbc_Conn.Open()
                Else
                    Re_Connect_Login(Nothing, Nothing)
                End If
            End If
            _Odbc_Cmd.Connection = _Odbc_Conn
            If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
            _Odbc_Cmd.CommandText = cmdText
            Odbc_Dr = _Odbc_Cmd.ExecuteReader(CommandBehavior.SingleRow)
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Reader_ODBC()
            End If

        End Try
        Return Odbc_Dr
    End Function

    ''' <summary>
    ''' Unlike the parameterless overload, this one skips CV. It stores the raw scalar and turns
    ''' DBNull into Nothing, so no row or a NULL value returns Nothing. Failures go to
    ''' Re_Connect_Login, so _ERR_MSG is untouched and the earlier _Object is returned.
    ''' </summary>
    Protected Function Execute_Scalar_String(ByVal iCmdText As String) As String
        cmdText = iCmdText
        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If
        Try
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = _Odbc_Cmd.ExecuteScalar
                    If IsDBNull(_Object) Then _Object = Nothing
            End Select
        Catch ex_ As Exception
            If Re_Connect_Login(ex_, Err) = True Then
                Execute_Scalar_String()
            End If
        End Try
        Return _Object
    End Function

    ''' <summary>
    ''' No row or a NULL value leaves _Object as Nothing, which converts to 0 on return. A zero
    ''' result therefore cannot be told apart from a missing one. Failures do not update _ERR_MSG.
    ''' </summary>
    Protected Function Execute_Scalar_Integer(ByVal iCmdText As String) As Integer
        cmdText = iCmdText
        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If
        Try
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = _Odbc_Cmd.ExecuteScalar
                    If IsDBNull(_Object) Then _Object = Nothing
            End Select
        Catch ex_ As Exception
            If Re_Connect_Login(ex_, Err) = True Then
                Execute_Scalar_Integer()
            End If
        End Try
        Return _Object
    End Function

    ''' <summary>
    ''' NULL or no row returns 0, as in the Integer overload. Unlike that overload, its catch goes
    ''' through Return_Error_Database, so _ERR_MSG is set on failure.
    ''' </summary>
    Protected Function Execute_Scalar_Double(ByVal iCmdText As String) As Double
        cmdText = iCmdText
        If LANRERO.DB_DRIVER = "MySQL ODBC" Then
            cmdText = cmdText.Replace("ISNULL", "IFNULL")
        End If
        Try
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If _Odbc_Conn.State = ConnectionState.Closed Then
                        If LANRERO.ReConnectDatabase_Auto = True Then
                            _Odbc_Conn.Open()
                        Else
                            Re_Connect_Login(Nothing, Nothing)
                        End If
                    End If
                    _Odbc_Cmd.Connection = _Odbc_Conn
                    If _Exist_Transaction = True Then _Odbc_Cmd.Transaction = _Odbc_Trans
                    _Odbc_Cmd.CommandText = cmdText
                    _Object = _Odbc_Cmd.ExecuteScalar
                    If IsDBNull(_Object) Then _Object = Nothing
            End Select
        Catch ex_ As Exception
            If Return_Error_Database(ex_, Err) = True Then
                Execute_Scalar_Double()
            End If
        End Try
        Return _Object
    End Function

End Class
