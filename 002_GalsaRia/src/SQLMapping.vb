' Keeps table names as Friend constants, so they are visible only within this assembly and their
' text is built into the code that uses them. Several names share one table: Company and Branch
' both resolve to IASCMP, and the Transac, Refund and Request pairs all resolve to RBSAM2 and
' RBSSM3.
Option Compare Text

''' <summary>
''' Table names, each qualified with the LANRERO schema prefix and used as the literal text.
''' </summary>
Public Class SQLMapping
#Region "Transfrom Table Sync"
    '----------------------------------------------------------------------------------------
    Friend Const Company As String = "LANRERO.IASCMP"
    ''' <summary>
    ''' Same text as Company, so both names address the same table.
    ''' </summary>
    Friend Const Branch As String = "LANRERO.IASCMP"
    Friend Const Bank As String = "LANRERO.IASBNK"
    Friend Const Region As String = "LANRERO.IASRGC"
    Friend Const Area As String = "LANRERO.IASARC"
    Friend Const Province As String = "LANRERO.IASSAC"
    Friend Const Amphur As String = "LANRERO.IASCWC"
    Friend Const ShopType As String = "LANRERO.IASCTY"
    Friend Const Customer As String = "LANRERO.IASCM1"
    Friend Const CustomerAddress As String = "LANRERO.IASSTO"
    Friend Const Van As String = "LANRERO.IASWHT"
    Friend Const Sales As String = "LANRERO.IASEMP"
    ''' <summary>
    ''' Brackets let the reserved word Class serve as the constant's name.
    ''' </summary>
    Friend Const [Class] As String = "LANRERO.IASITC"
    Friend Const Category As String = "LANRERO.IASIMC"
    Friend Const Item As String = "LANRERO.IASPM1"
    Friend Const Unit As String = "LANRERO.IASUNT"
    Friend Const UnitOfItem As String = "LANRERO.IASUOM"
    Friend Const GroupPrice As String = "LANRERO.IASPT0"
    Friend Const GroupPriceList As String = "LANRERO.IASPT2"
    Friend Const ARHeader As String = "LANRERO.IASAM2"
    Friend Const ARDetail As String = "LANRERO.IASSM3"
    Friend Const ToVanHeader As String = "LANRERO.IASIM0"
    Friend Const ToVanDetail As String = "LANRERO.IASIM2"
    Friend Const Coupon As String = "LANRERO.IASCUP"
    Friend Const Au_Sales As String = "LANRERO.IASAUS"
    Friend Const TransacHeader As String = "LANRERO.RBSAM2"
    Friend Const TransacDetail As String = "LANRERO.RBSSM3"
    Friend Const TransacDetailCoupon As String = "LANRERO.RBSOER"
    Friend Const PaymentHeader As String = "LANRERO.RBSAMR"
    Friend Const PaymentDetail_Pay As String = "LANRERO.RBSAM3"
    Friend Const PaymentDetail_Inv As String = "LANRERO.RBSAM4"
    Friend Const CountHeader As String = "LANRERO.RBSPC1"
    Friend Const CountDetail As String = "LANRERO.RBSPC2"
    Friend Const TransMoneyHeader As String = "LANRERO.LANRERO175H"
    Friend Const TransMoneyDetail As String = "LANRERO.LANRERO174D"
    ''' <summary>
    ''' Same tables as TransacHeader and TransacDetail, so code using either pair reads and writes
    ''' the same rows.
    ''' </summary>
    Friend Const RefundHeader As String = "LANRERO.RBSAM2"
    Friend Const RefundDetail As String = "LANRERO.RBSSM3"
    ''' <summary>
    ''' Also the TransacHeader and TransacDetail tables.
    ''' </summary>
    Friend Const RequestHeader As String = "LANRERO.RBSAM2"
    Friend Const RequestDetail As String = "LANRERO.RBSSM3"

#End Region

End Class
