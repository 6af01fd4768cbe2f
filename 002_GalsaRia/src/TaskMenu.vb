''' <summary>
''' Groups fixed three-character string codes into nested classes, one per area, so code can refer
''' to them by name instead of by literal. The first digit of each code matches its group: 1 for
''' Interface, 2 for MasterData, 3 for Setting, 4 for Inventory, 5 for Transaction, 6 for Database
''' and 8 for System. Report has no codes.
''' </summary>
Public Class TaskMenu
    ''' <summary>
    ''' The brackets are required because Interface is a Visual Basic keyword, and the same applies
    ''' to [Class] below.
    ''' </summary>
    Friend Class [Interface]
        ''' <summary>
        ''' Unlike the Const members, c is an instance property, so reading it requires a
        ''' [Interface] object; it always returns "01".
        ''' </summary>
        Friend ReadOnly Property c() As String
            Get
                Return "01"
            End Get
        End Property
        ''' <summary>
        ''' The codes are strings, so they compare as text and "101" does not equal "0101" or "
        ''' 101".
        ''' </summary>
        Friend Const SetPath As String = "101"
        Friend Const Import_SQL As String = "102"
        Friend Const Export_SQL As String = "103"
        Friend Const Import_Text As String = "104"
        Friend Const Export_Text As String = "105"
        Friend Const ReceiveData_HeadOffice As String = "106"
    End Class

    Friend Class MasterData
        Friend Const Company As String = "201"
        Friend Const Branch As String = "202"
        Friend Const Van As String = "203"
        ''' <summary>
        ''' MasterData skips 204 through 206, so the codes here are not contiguous.
        ''' </summary>
        Friend Const RefundType As String = "207"
        Friend Const ReasonVisit As String = "208"
        Friend Const Bank As String = "209"
        Friend Const Survey As String = "210"
        Friend Const Expense As String = "211"
        Friend Const Activity As String = "212"
        Friend Const Coupon As String = "213"
        Friend Const Position As String = "214"
        Friend Const Employee As String = "215"
        Friend Const Sales As String = "216"
        Friend Const ShopType As String = "217"
        Friend Const Region As String = "218"
        Friend Const Area As String = "219"
        Friend Const Province As String = "220"
        Friend Const Amphur As String = "221"
        Friend Const Customer As String = "222"
        Friend Const TripGroup As String = "223"
        Friend Const [Class] As String = "224"
        Friend Const Category As String = "225"
        Friend Const Item As String = "226"
        Friend Const Unit As String = "227"
        Friend Const Supplier As String = "228"
        Friend Const Warehouse As String = "229"
        Friend Const Range As String = "230"
        Friend Const Attribute As String = "231"
    End Class

    Friend Class Setting
        Friend Const TripSchedule As String = "301"
        Friend Const SalesTarget As String = "302"
        Friend Const GenerateCallCard As String = "303"
        Friend Const Broadcast As String = "304"
        Friend Const PromotionSetting As String = "305"
        Friend Const AccumulatePromotionSetting As String = "306"
        Friend Const GenerateAccumulatePurchase As String = "307"
        Friend Const DiscountSetting As String = "308"
        Friend Const GroupPriceList As String = "309"
        Friend Const CreateMessage As String = "310"
        Friend Const ClearMessage As String = "311"
        Friend Const GroupOfPromotion As String = "312"
        Friend Const DiscountByItem As String = "313"
        Friend Const DiscountByGroup As String = "314"
        Friend Const FreeItemByItem As String = "315"
        Friend Const FreeItemByGroup As String = "316"
        Friend Const DirectShipByItem As String = "317"
        Friend Const DirectShipByGroup As String = "318"
        Friend Const PromotionEffective As String = "319"
        Friend Const PointByItem As String = "320"
        Friend Const PointByGroup As String = "321"
        Friend Const PurchaseByItem As String = "322"
        Friend Const PurchaseByGroup As String = "323"
        Friend Const PromotionTarget As String = "324"
        Friend Const Budget As String = "325"
    End Class

    Friend Class Inventory
        Friend Const ToVan As String = "401"
        Friend Const ReturnVan As String = "402"
        Friend Const ProductTransfer As String = "403"
        Friend Const AdjustVan As String = "404"
        Friend Const StockOnVan As String = "405"
        Friend Const ReceivedSupplier As String = "406"
        Friend Const ReturnSupplier As String = "407"
        Friend Const TransferToVan As String = "408"
        Friend Const ReturnFromVan As String = "409"
        Friend Const TransferBetweenVan As String = "410"
        Friend Const AdjustStock As String = "411"
        Friend Const StockOnWarehouse As String = "412"
    End Class

    Friend Class Transaction
        Friend Const SyncInfo As String = "501"
        Friend Const ViewPDATransaction As String = "502"
        Friend Const MaintainOutStandingInvoice As String = "503"
        Friend Const MaintainSalesOrder As String = "504"
        Friend Const UpdateCountStockOnVan As String = "505"
        Friend Const EndPeriod As String = "506"
        Friend Const ClearTransaction As String = "507"
        Friend Const ClearTemp As String = "508"
        Friend Const ViewUserLOG As String = "509"
        Friend Const EndDaily As String = "510"
    End Class

    ''' <summary>
    ''' Empty, so there are no 7xx report codes.
    ''' </summary>
    Friend Class Report
    End Class

    ''' <summary>
    ''' Inside TaskMenu, an unqualified Database resolves to this nested class rather than to the
    ''' Database base class that GroupAccount inherits.
    ''' </summary>
    Friend Class Database
        Friend Const BackupDatabase As String = "601"
    End Class

    ''' <summary>
    ''' Inside TaskMenu, this nested class hides the System namespace, so any framework type used in
    ''' this class would need the Global.System prefix.
    ''' </summary>
    Friend Class System
        Friend Const SystemConfiguration As String = "801"
        Friend Const DocumentNumber As String = "802"
        Friend Const Security As String = "803"
        ''' <summary>
        ''' GroupAccounts and UserAccounts are plural, which keeps these names distinct from the
        ''' GroupAccount class.
        ''' </summary>
        Friend Const GroupAccounts As String = "804"
        Friend Const UserAccounts As String = "805"
    End Class
End Class
