' Client-side WCF contracts for a registration service: two enums serialized as data contracts and
' an interface whose four operations are each bound to a SOAP action URI. A client built on
' IRegistrationService sends a RegistrationContract to RegistrationCheck or RegisterDevice and
' gets a RegStatus back, while RegisterCustomer takes a Customer and returns a string.
' ConfigurationName is the name WCF uses to match this contract to a client endpoint entry in
' configuration.
Namespace RegistrationService
    
    ''' <summary>
    ''' Name and Namespace must match the service's data contract for values to deserialize; members
    ''' carry EnumMemberAttribute without a Value, so they travel by member name, not by the integer
    ''' shown.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetCustomerResult", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService")>  _
    Public Enum GetCustomerResult As Integer
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Retrieved = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NotFound = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        GetError = 2
    End Enum
    
    ''' <summary>
    ''' RegStatus values also serialize by name; a value from the service with no matching member
    ''' here makes deserialization fail on the client instead of yielding an unknown number.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="RegStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService")>  _
    Public Enum RegStatus As Integer
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Accepted = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Rejected = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Theftted = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        BadUserNameOrPassword = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        BadRegKeyOrStationNumber = 4
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ExceededChanges = 5
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        [Exception] = 6
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Expired = 7
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Exception2 = 8
        
        ''' <summary>
        ''' A check written as status = Accepted treats Accepted7Days as a different result, so
        ''' callers testing for acceptance must handle both members.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Accepted7Days = 9
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="RegistrationService.IRegistrationService")>  _
    Public Interface IRegistrationService
        
        ''' <summary>
        ''' Action and ReplyAction must equal the URIs the service dispatches on; changing them on
        ''' one side only leaves calls without a matching operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRegistrationService/GetData", ReplyAction:="http://tempuri.org/IRegistrationService/GetDataResponse")>  _
        Function GetData(ByVal value As Integer) As String
        
        ''' <summary>
        ''' RegistrationCheck and RegisterDevice share parameter and return types, so only their
        ''' action URIs tell them apart on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRegistrationService/RegistrationCheck", ReplyAction:="http://tempuri.org/IRegistrationService/RegistrationCheckResponse")>  _
        Function RegistrationCheck(ByVal composite As CAP.RegistrationService.RegistrationContract) As CAP.RegistrationService.RegStatus
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRegistrationService/RegisterDevice", ReplyAction:="http://tempuri.org/IRegistrationService/RegisterDeviceResponse")>  _
        Function RegisterDevice(ByVal composite As CAP.RegistrationService.RegistrationContract) As CAP.RegistrationService.RegStatus
        
        ''' <summary>
        ''' Returns a plain String rather than RegStatus or GetCustomerResult, so its outcome is not
        ''' expressed through either enum.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRegistrationService/RegisterCustomer", ReplyAction:="http://tempuri.org/IRegistrationService/RegisterCustomerResponse")>  _
        Function RegisterCustomer(ByVal composite As CAP.RegistrationService.Customer) As String
    End Interface
    
End Namespace
