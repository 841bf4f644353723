Namespace RegistrationService

    <System.Runtime.Serialization.DataContractAttribute(Name:="RegistrationContract", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService"),  _
     System.SerializableAttribute()>  _
    Public Class RegistrationContract
        Implements System.Runtime.Serialization.IExtensibleDataObject

        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
    End Class

    <System.Runtime.Serialization.DataContractAttribute(Name:="Customer", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService"),  _
     System.SerializableAttribute()>  _
    Public Class Customer
        Implements System.Runtime.Serialization.IExtensibleDataObject

        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
    End Class

End Namespace
