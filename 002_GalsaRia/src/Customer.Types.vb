' Declares the record structures for customer, promotion, combo-set and attribute rows, and adds
' Export_Customer to the Customer class through its Database base. The structures hold fields
' only. Every one but CustomerComboSet carries an IsRecord flag; CustomerComboSet names it
' is_record. Export_Customer writes its UPDATE into the inherited cmdText and then runs
' Execute_NonQuery, so that text must be set immediately before the call.
Partial Public Class Customer
    Inherits Database

    Public Structure CustPromotion
        Friend IsRecord As Boolean
        Friend CustNo As String
        Friend PromType As String
        Friend PromNo As String
        Friend CreatedDate As String
        Friend CreatedTime As String
        Friend Priority As Short
    End Structure

    Friend Structure CustomerComboSet
        Friend is_record As Boolean
        Friend CustNo As String
        Friend CSetNo As String
    End Structure

    Public Structure CustomerType
        ''' <summary>
        ''' A new instance has IsRecord False and every String Nothing, since structure fields take
        ''' their type defaults. Term, AvgItem and OneTime are Short, so they cannot hold values
        ''' above 32767.
        ''' </summary>
        Friend IsRecord As Boolean
        Public CustNo As String
        Public CustName As String
        Public GroupCode As String
        Public ShopTypeCode As String
        Public Contact1 As String
        Public Contact2 As String
        Public Addr1 As String
        Public Addr2 As String
        Public Postcode As String
        Public Tumbol As String
        Public AmphurCode As String
        Public ProvCode As String
        Public Phone As String
        Public Status As String
        Public PayType As String
        Public Term As Short
        Public Limit As Double
        Public Balance As Double
        Public AvgSale As Double
        Public AvgItem As Short
        Public OneTime As Short
        Public Email As String
        Public Latitude As String
        Public Longtitude As String
        Public OnhandPoint As Single
        Public TotalSalesAmt As Double
        Public BusinessType As String
        Public Value1 As String
        Public Value2 As String
        Public Value3 As String
        Friend RegionCode As String
        Friend AreaCode As String
        Friend PriceListNo As String
        Friend TemporaryBill As Short

        ''' <summary>
        ''' These four fields, like the other Friend fields, are visible only inside this assembly,
        ''' while the Public fields can be set by any caller.
        ''' </summary>
        Friend CompanyID As String
        Friend BranchCode As String
        Friend TaxID As String
        Friend TaxBranchID As String
    End Structure

    Public Structure AttributeRecord
        Friend IsRecord As Boolean
        Friend CustNo As String
        Friend TableCode As String
        Friend DataCode As String
    End Structure

    Public Structure CustomerPromotion
        Public IsRecord As Boolean
        Public CustNo As String
        Public DiscSeq As String
        Public PriceListNo As String
        Public DiscItem1 As String
        Public DiscItem2 As String
        Public DiscItem3 As String
        Public DiscGroup1 As String
        Public DiscGroup2 As String
        Public DiscGroup3 As String
        Public FreeItem1 As String
        Public FreeItem2 As String
        Public FreeItem3 As String
        Public FreeGroup1 As String
        Public FreeGroup2 As String
        Public FreeGroup3 As String
        Public DirectShipItem1 As String
        Public DirectShipItem2 As String
        Public DirectShipItem3 As String
        Public DirectShipGroup1 As String
        Public DirectShipGroup2 As String
        Public DirectShipGroup3 As String
    End Structure

    Friend Function Export_Customer(ByVal xCustNo As String) As Boolean
        Try
            ' Only rows still unexported (Exported 0 or NULL) change, so a customer who was
            ' already exported keeps its first ExportedDate, which GETDATE takes from the database
            ' server clock.
            cmdText = " UPDATE Customer SET Exported = 1 ,ExportedDate = GETDATE() WHERE CustNo = " & CSQ(xCustNo) & " AND (Exported = 0 OR Exported IS NULL)"
            recordAffect = Execute_NonQuery()
            ' True means only that nothing threw. recordAffect is stored but not checked, so an
            ' unknown or already exported customer also returns True.
            Return True
        Catch ex As Exception
            Export_Customer = False
            MessageBox.Show(ex.Message, "Export_Customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Class
