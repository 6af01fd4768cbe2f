Option Compare Text
Public Class DataStructures
    ''' <summary>
    ''' Value holder for one price-list line; as a Structure it is copied whenever it is assigned or
    ''' passed ByVal.
    ''' </summary>
    Public Structure PriceListItemType
        Public IsRecord As Boolean

        Public PriceListNo As String
        Public ItemCode As String
        Public UnitCode As String
        Public UnitFactor As Double
        Public UnitPrice As Double
        Public UnitVat As Double
        Friend CompanyID As String
    End Structure

    ''' <summary>
    ''' Header-level counterpart of PriceListItemType; its lines are tied to it through the shared
    ''' PriceListNo.
    ''' </summary>
    Public Structure PriceListType
        Public IsRecord As Boolean

        Public PriceListNo As String
        Public PriceListDesc As String
        Friend CompanyID As String
        Friend Approved As Short
        Friend PriceRequest As Short
    End Structure
End Class
