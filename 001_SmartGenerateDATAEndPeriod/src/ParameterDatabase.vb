''' <summary>
''' The program's data-access base: runs the Database base's commands with values bound as ODBC
''' parameters ("?" in the text, in order).
''' </summary>
Public MustInherit Class ParameterDatabase
    Inherits Database

    ''' <summary>
    ''' Runs an INSERT, UPDATE or DELETE with the values bound to the shared command and returns the
    ''' rows changed. The parameters are cleared again, so later commands on the shared command run
    ''' without them. A failure that the base only notes in _ERR_MSG is thrown.
    ''' </summary>
    Protected Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        _ERR_MSG = ""
        Try
            For Each value As Object In values
                ODBC_Command.Parameters.AddWithValue("", If(value, DBNull.Value))
            Next
            Dim changed As Integer = Execute_NonQuery(sql)
            If _ERR_MSG <> "" Then Throw New ApplicationException(_ERR_MSG)
            Return changed
        Finally
            ODBC_Command.Parameters.Clear()
        End Try
    End Function
End Class
