Imports System.ServiceModel
Imports System.ServiceModel.Description

''' <summary>
''' Database kinds for the stock database connection; values are sent as integers.
''' </summary>
Public Enum ConnectionTypeEnum As Integer
    Access = 0
    SqlServer = 1
End Enum

''' <summary>
''' Every value but AnyDocument is a distinct power of two, so types can be combined, e.g.
''' SalesInvoice Or CustomerOrder = 5.
''' </summary>
Public Enum DocumentTypeEnum As Integer
    AnyDocument = 0
    SalesInvoice = 1
    PurchaseInvoice = 2
    CustomerOrder = 4
    PayInSlip = 8
    PayOutOrder = 16
    PurchaseOrder = 32
    CustomerReturnOrder = 64
    SupplierReturnOrder = 128
    Correction = 256
    Revaluation = 512
    GoodsTransferNote = 1024
    TransferOrder = 2048
End Enum

''' <summary>
''' Document kinds that the agents exchange; each is the DocumentTypeEnum value that
''' Document.getDirection sorts by direction.
''' </summary>
Public Enum DocumentTypeAction As Integer
    typSale = 1
    typSaleReturn = 2
    typCustomerOrder = 4
    typCashDeposit = 8
    typCashWithdrawal = 16
End Enum

''' <summary>
''' Only approved documents are loaded.
''' </summary>
Public Enum DocumentStatusAction As Integer
    docOK = StatusEnum.Approved
End Enum

''' <summary>
''' The tovar_type of a goods item; TcuConversion writes 0 for goods.
''' </summary>
Public Enum GoodTypeAction As Integer
    typRegularGood = 0
End Enum
