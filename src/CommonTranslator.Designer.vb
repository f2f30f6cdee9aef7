Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class CommonTranslator

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BarCodeTerminalHosting.CommonTranslator", GetType(CommonTranslator).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Accumulated from orders.
        '''</summary>
        Friend Shared ReadOnly Property AccumulatedFromOrders() As String
            Get
                Return ResourceManager.GetString("AccumulatedFromOrders", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to time.
        '''</summary>
        Friend Shared ReadOnly Property CommandTime() As String
            Get
                Return ResourceManager.GetString("CommandTime", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Count command received,.
        '''</summary>
        Friend Shared ReadOnly Property CountCommandReceived() As String
            Get
                Return ResourceManager.GetString("CountCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Count returned.
        '''</summary>
        Friend Shared ReadOnly Property CountValueReturned() As String
            Get
                Return ResourceManager.GetString("CountValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetContractorPartialList command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetContractorPartialListCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetContractorPartialListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Contractors returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetContractorPartialListValueReturned() As String
            Get
                Return ResourceManager.GetString("GetContractorPartialListValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetGoodPartialList command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetGoodPartialListCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetGoodPartialListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Goods returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetGoodPartialListValueReturned() As String
            Get
                Return ResourceManager.GetString("GetGoodPartialListValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetItem command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetItemCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetItemCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item returned.
        '''</summary>
        Friend Shared ReadOnly Property GetItemValueReturned() As String
            Get
                Return ResourceManager.GetString("GetItemValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetPartialList command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetPartialListCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetPartialListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Items returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetPartialListValueReturned() As String
            Get
                Return ResourceManager.GetString("GetPartialListValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetRestaurantMenu command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetRestaurantMenuCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetRestaurantMenuCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Menu returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetRestaurantMenuValueReturned() As String
            Get
                Return ResourceManager.GetString("GetRestaurantMenuValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetRestaurantTablesList command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetRestaurantTablesListCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetRestaurantTablesListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tables returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetRestaurantTablesListValueReturned() As String
            Get
                Return ResourceManager.GetString("GetRestaurantTablesListValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GetUOMPartialList command received,.
        '''</summary>
        Friend Shared ReadOnly Property GetUOMPartialListCommandReceived() As String
            Get
                Return ResourceManager.GetString("GetUOMPartialListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Units returned:.
        '''</summary>
        Friend Shared ReadOnly Property GetUOMPartialListValueReturned() As String
            Get
                Return ResourceManager.GetString("GetUOMPartialListValueReturned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Agent {0} is not found..
        '''</summary>
        Friend Shared ReadOnly Property msgAgentNotFound() As String
            Get
                Return ResourceManager.GetString("msgAgentNotFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The agent is not set..
        '''</summary>
        Friend Shared ReadOnly Property msgAgentNotSet() As String
            Get
                Return ResourceManager.GetString("msgAgentNotSet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The program is already started..
        '''</summary>
        Friend Shared ReadOnly Property msgApplicationAllreadyStarted() As String
            Get
                Return ResourceManager.GetString("msgApplicationAllreadyStarted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Enter the first name..
        '''</summary>
        Friend Shared ReadOnly Property msgInvalidFirstName() As String
            Get
                Return ResourceManager.GetString("msgInvalidFirstName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Enter the last name..
        '''</summary>
        Friend Shared ReadOnly Property msgInvalidLastName() As String
            Get
                Return ResourceManager.GetString("msgInvalidLastName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The trial period has expired. Please register the program..
        '''</summary>
        Friend Shared ReadOnly Property msgPeriodExpired() As String
            Get
                Return ResourceManager.GetString("msgPeriodExpired", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The agent has no warehouses set..
        '''</summary>
        Friend Shared ReadOnly Property msgPointLIstNotSet() As String
            Get
                Return ResourceManager.GetString("msgPointLIstNotSet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Thank you! The program is registered..
        '''</summary>
        Friend Shared ReadOnly Property msgRegistered() As String
            Get
                Return ResourceManager.GetString("msgRegistered", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The answer key is wrong. The program is not registered..
        '''</summary>
        Friend Shared ReadOnly Property msgRegistrationFail() As String
            Get
                Return ResourceManager.GetString("msgRegistrationFail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Restaurant hall {0} is not found..
        '''</summary>
        Friend Shared ReadOnly Property msgRestaurantHallIdNotFound() As String
            Get
                Return ResourceManager.GetString("msgRestaurantHallIdNotFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The restaurant hall is not set..
        '''</summary>
        Friend Shared ReadOnly Property msgRestaurantHallIdNotSet() As String
            Get
                Return ResourceManager.GetString("msgRestaurantHallIdNotSet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The connection string of the accounting database is empty. Set it in Settings..
        '''</summary>
        Friend Shared ReadOnly Property msgTCUConnectionStringEmpty() As String
            Get
                Return ResourceManager.GetString("msgTCUConnectionStringEmpty", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The login or the password is wrong..
        '''</summary>
        Friend Shared ReadOnly Property msgWrongLoginOrPassword() As String
            Get
                Return ResourceManager.GetString("msgWrongLoginOrPassword", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Documents saved: .
        '''</summary>
        Friend Shared ReadOnly Property PostDocumentListCommandComplete() As String
            Get
                Return ResourceManager.GetString("PostDocumentListCommandComplete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to PostDocumentList command received,.
        '''</summary>
        Friend Shared ReadOnly Property PostDocumentListCommandReceived() As String
            Get
                Return ResourceManager.GetString("PostDocumentListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item saved.
        '''</summary>
        Friend Shared ReadOnly Property PostItemCommandComplete() As String
            Get
                Return ResourceManager.GetString("PostItemCommandComplete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to PostItem command received,.
        '''</summary>
        Friend Shared ReadOnly Property PostItemCommandReceived() As String
            Get
                Return ResourceManager.GetString("PostItemCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Items saved:.
        '''</summary>
        Friend Shared ReadOnly Property PostPartialListCommandComplete() As String
            Get
                Return ResourceManager.GetString("PostPartialListCommandComplete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to PostPartialList command received,.
        '''</summary>
        Friend Shared ReadOnly Property PostPartialListCommandReceived() As String
            Get
                Return ResourceManager.GetString("PostPartialListCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inventory list saved,.
        '''</summary>
        Friend Shared ReadOnly Property SaveCommandComplete() As String
            Get
                Return ResourceManager.GetString("SaveCommandComplete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Save command received,.
        '''</summary>
        Friend Shared ReadOnly Property SaveCommandReceived() As String
            Get
                Return ResourceManager.GetString("SaveCommandReceived", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document of a mobile agent.
        '''</summary>
        Friend Shared ReadOnly Property txtSupportingDocument() As String
            Get
                Return ResourceManager.GetString("txtSupportingDocument", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer request for order {0} (No. {1}) of {2}.
        '''</summary>
        Friend Shared ReadOnly Property txtTransferQueryRestaurant() As String
            Get
                Return ResourceManager.GetString("txtTransferQueryRestaurant", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
