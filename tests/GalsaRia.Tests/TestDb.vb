Imports System.Data.Odbc
Imports System.Security.Cryptography
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Connects the library as the program does (LANRERO.ConnectionString, DB_DRIVER, a shared
''' Database connection, the UserLog object) and reads the tables back on a connection of its own.
''' </summary>
Public Module TestDb
    Public ReadOnly ConnStr As String = "DRIVER={MySQL ODBC 8.0 Unicode Driver};SERVER=localhost;DATABASE=" &
        If(Environment.GetEnvironmentVariable("GALSA_DB"), "galsaria") & ";UID=galsaria;PWD=galsaria;OPTION=67108866"
    Private _Opened As Boolean

    Public Sub Connect()
        If _Opened Then Return
        Dialogs.Watch()
        LANRERO.ConnectionString = ConnStr
        LANRERO.DB_DRIVER = "MySQL ODBC"
        Assert.True(New Database().Open_Connection())
        mDeclaration.UserLOGObj = New UserLog
        _Opened = True
    End Sub

    Public Function Query(ByVal sql As String) As DataTable
        Using conn As New OdbcConnection(ConnStr)
            Dim table As New DataTable
            conn.Open()
            Using da As New OdbcDataAdapter(sql, conn)
                da.Fill(table)
            End Using
            Return table
        End Using
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Dim t As DataTable = Query(sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Public Sub Exec(ByVal ParamArray sqls() As String)
        Using conn As New OdbcConnection(ConnStr)
            conn.Open()
            For Each sql As String In sqls
                Using cmd As New OdbcCommand(sql, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The values of one column of the first table of a DataSet.</summary>
    Public Function Col(ByVal ds As DataSet, ByVal name As String) As List(Of String)
        Return Col(ds.Tables(0), name)
    End Function

    Public Function Col(ByVal t As DataTable, ByVal name As String) As List(Of String)
        Return t.Rows.Cast(Of DataRow).Select(Function(r) Convert.ToString(r(name))).ToList()
    End Function

    ''' <summary>Encrypts a setting the way SystemConf stores it.</summary>
    Public Function Encrypt(ByVal plain As String) As String
        Using des As New TripleDESCryptoServiceProvider
            Dim data As Byte() = Encoding.UTF8.GetBytes(plain)
            Return Convert.ToBase64String(des.CreateEncryptor(SimpleTripleDES.Key, SimpleTripleDES.IV).TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Module
