''' <summary>
''' Accumulated purchases: CustomerPurchase holds each customer's NetTotal of posted invoices
''' (TransacType '3', DocStatus 'P') per period (PeriodID, the "yyyy/MM" month of DocDate), which
''' Customer.GetCustomerLookup_HaveAccPur reads.
''' </summary>
Public Class AccumulateBO
    Inherits ParameterDatabase

    ''' <summary>Rebuilds CustomerPurchase from the invoices; returns the rows written.</summary>
    Public Shared Function Generate_Accumulate_by_Customer(ByVal progress As ProgressBar) As Integer
        Dim data As New AccumulateBO
        progress.Maximum = 2
        progress.Value = 0
        data.Execute("DELETE FROM CustomerPurchase")
        progress.Value = 1
        Dim written As Integer = data.Execute("INSERT INTO CustomerPurchase(PeriodID, CustNo, NetTotal)" &
            " SELECT LEFT(DocDate,7), CustNo, SUM(NetTotal) FROM Transac_Header" &
            " WHERE TransacType = '3' AND DocStatus = 'P' GROUP BY LEFT(DocDate,7), CustNo")
        progress.Value = 2
        Return written
    End Function
End Class
