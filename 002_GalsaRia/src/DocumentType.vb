Option Compare Text
Public Class DocumentType
    Inherits Database

    ''' <summary>
    ''' Filled by the Import, update and existence methods instead of a message box. Callers may
    ''' also set it, for example to clear it before a call.
    ''' </summary>
    Private _ERR As String
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal Value As String)
            _ERR = Value
        End Set
    End Property

    ''' <summary>
    ''' Note and Status are never written by the methods of this class.
    ''' </summary>
    Structure DocumentTypeType
        Friend IsRecord As Boolean
        Friend DocumentTypeCode As String
        Friend DocumentTypeName As String
        Friend WHSRef As String
        Friend Note As String
        Friend Status As Char
    End Structure

    ''' <summary>
    ''' Only DocumentTypeCode, DocumentTypeName and WHSRef are inserted, and the insert is logged
    ''' only when at least one row was added. Errors show a message box and return False.
    ''' </summary>
    Public Function AddDocumentType(ByVal record As DocumentTypeType) As Boolean
        Try

            cmdText = " INSERT INTO DocumentType(DocumentTypeCode, DocumentTypeName, WHSRef)" _
                    & " VALUES(" & CSQ(record.DocumentTypeCode) & ", " & CSQ(record.DocumentTypeName) & ", " & CSQ(record.WHSRef) & ")"

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch x As Exception
            MessageBox.Show("Could not add new record to TripSchedule!" & Chr(13) & Chr(10) & x.Message, _
            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same insert without logging or UI, for batch use. A failure returns False and leaves the
    ''' message in ERR.
    ''' </summary>
    Public Function AddDocumentType_Import(ByVal record As DocumentTypeType) As Boolean
        Try

            cmdText = " INSERT INTO DocumentType(DocumentTypeCode, DocumentTypeName, WHSRef)" _
                    & " VALUES(" & CSQ(record.DocumentTypeCode) & ", " & CSQ(record.DocumentTypeName) & ", " & CSQ(record.WHSRef) & ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True Else Return False

        Catch x As Exception
            _ERR = x.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matches on DocumentTypeCode, so the code itself cannot be changed here. False covers both
    ''' "no such code" and an error, and only ERR tells them apart.
    ''' </summary>
    Public Function Update_DocumentType(ByVal record As DocumentTypeType) As Boolean
        Try
            cmdText = "Update DocumentType Set DocumentTypeName = " & CSQ(record.DocumentTypeName) & " ,WHSRef = " & CSQ(record.WHSRef) _
                    & " WHERE DocumentTypeCode = " & CSQ(record.DocumentTypeCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True Else Return False
        Catch x As Exception
            _ERR = x.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' An error also returns False, so a False result is reliable only when ERR has not changed.
    ''' </summary>
    Public Function IsExistDocumentType(ByVal iDocTypeCode As String) As Boolean
        Dim intRecordCount As Integer = 0
        Try
            cmdText = "SELECT COUNT(*) FROM DocumentType" _
                    & " WHERE DocumentTypeCode = " & CSQ(iDocTypeCode)
            intRecordCount = Execute_Scalar_Integer()
            If intRecordCount > 0 Then Return True Else Return False

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

End Class
