' Moves an order or transaction document from a dummy customer to a real customer number. Each
' method builds its UPDATE in the inherited cmdText, runs it with Execute_NonQuery and returns
' True only when a row changed. A caught exception returns False and leaves its message in ERR.
Option Compare Text
Public Class DummyCustomer
    Inherits Database
    Public Structure DummyCustomerType
        Friend IsRecord As Boolean
        Friend DocNo As String
        Friend DummyCustNo As String
        Friend NewCustNo As String
        Friend TableType As String
    End Structure

    ''' <summary>
    ''' Holds the message of the last caught exception. It is not cleared on success, so read it
    ''' only after a False result.
    ''' </summary>
    Dim _ERR As String
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property

    Public Function Update_DummyCustomer_OB_Transactoin(ByVal record As DummyCustomerType) As Boolean
        Try

            ' The statement also matches the dummy CustNo, so a second run after a successful one
            ' changes no row and returns False.
            cmdText = "Update OrderHeader Set CustNo = " & CSQ(record.NewCustNo) & _
                      " WHERE OrderNo = " & CSQ(record.DocNo) & " AND CustNo =" & CSQ(record.DummyCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True Else Return False

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    Public Function Update_DummyCustomer_Invoice_Transactoin(ByVal record As DummyCustomerType) As Boolean
        Try

            cmdText = "Update Transac_Header Set CustNo = " & CSQ(record.NewCustNo) & _
                      " WHERE DocNo = " & CSQ(record.DocNo) & " AND CustNo =" & CSQ(record.DummyCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True Else Return False

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

End Class
