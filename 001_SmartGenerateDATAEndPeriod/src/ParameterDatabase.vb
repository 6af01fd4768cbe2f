''' <summary>
''' The program's data-access base: runs the Database base's commands with values bound as ODBC
''' parameters ("?" in the text, in order).
''' </summary>
Public MustInherit Class ParameterDatabase
    Inherits Database

    ''' <summary>
    ''' Binds the values to the shared command, runs it through one of the base's calls and clears the
    ''' parameters again, so later commands on the shared command run without them. A failure that
    ''' the base only notes in _ERR_MSG is thrown.
    ''' </summary>
    Protected Function WithValues(Of T)(ByVal run As Func(Of T), ByVal ParamArray values() As Object) As T
        _ERR_MSG = ""
        Try
            For Each value As Object In values
                ODBC_Command.Parameters.AddWithValue("", If(value, DBNull.Value))
            Next
            Dim answer As T = run()
            If _ERR_MSG <> "" Then Throw New ApplicationException(_ERR_MSG)
            Return answer
        Finally
            ODBC_Command.Parameters.Clear()
        End Try
    End Function

    ''' <summary>Runs an INSERT, UPDATE or DELETE with the values; returns the rows changed.</summary>
    Protected Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return WithValues(Function() Execute_NonQuery(sql), values)
    End Function
End Class
