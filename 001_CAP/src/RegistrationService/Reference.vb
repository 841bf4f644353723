' Defines two data contract classes, Registration and Device, which carry registration records
' through the service boundary by way of the DataContractSerializer. Each class keeps its values
' in private backing fields and exposes them as DataMember properties. A setter raises
' PropertyChanged only when the new value differs from the stored one, so bound listeners see real
' changes only. Registration holds a Customer, an array of Device and their numeric ids, and each
' Device refers back to a Registration and its RegistrationId. ExtensionData keeps wire members
' these classes do not declare, so they survive a read and write back through the same object.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace RegistrationService
    
    ''' <summary>
    ''' The contract Name and Namespace must match what the service sends, or the serializer will
    ''' not map incoming elements onto this class. Serializable also allows field-based
    ''' serialization, and DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Registration", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService"),  _
     System.SerializableAttribute()>  _
    Public Class Registration
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps this field out of field-based serialization. The data contract
        ''' serializer reaches unknown members only through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets a field-based deserializer accept a stream without this member and
        ''' leave the default value: False, 0, Nothing or Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ActiveField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CustomerField As Customer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Customer_IdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DevicesField() As Device
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegisteredStationsField As Short
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValidThroughField As Date
        
        ''' <summary>
        ''' This setter raises no change event because the serializer, not the UI, fills and reads
        ''' it.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Active() As Boolean
            Get
                Return Me.ActiveField
            End Get
            Set
                ' Value types are compared with Equals, so assigning the value already held does
                ' nothing. For example, if Active is False, setting False raises no event, while
                ' setting True stores it and raises "Active".
                If (Me.ActiveField.Equals(value) <> True) Then
                    Me.ActiveField = value
                    Me.RaisePropertyChanged("Active")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppName() As String
            Get
                Return Me.AppNameField
            End Get
            Set
                ' The comparison is by reference, not by text. Two separate String instances
                ' holding the same characters count as different, so assigning an equal but
                ' distinct string still stores it and raises "AppName".
                If (Object.ReferenceEquals(Me.AppNameField, value) <> True) Then
                    Me.AppNameField = value
                    Me.RaisePropertyChanged("AppName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Customer() As Customer
            Get
                Return Me.CustomerField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CustomerField, value) <> True) Then
                    Me.CustomerField = value
                    Me.RaisePropertyChanged("Customer")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Customer_Id is a separate field from the Customer object. Setting one never updates the
        ''' other, so callers must keep the two consistent themselves.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Customer_Id() As Integer
            Get
                Return Me.Customer_IdField
            End Get
            Set
                If (Me.Customer_IdField.Equals(value) <> True) Then
                    Me.Customer_IdField = value
                    Me.RaisePropertyChanged("Customer_Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Devices() As Device()
            Get
                Return Me.DevicesField
            End Get
            Set
                ' Only assigning a different array instance raises "Devices". Changing or
                ' replacing elements inside the current array is not detected and raises no event.
                If (Object.ReferenceEquals(Me.DevicesField, value) <> True) Then
                    Me.DevicesField = value
                    Me.RaisePropertyChanged("Devices")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                If (Me.IdField.Equals(value) <> True) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property [Key]() As String
            Get
                Return Me.KeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KeyField, value) <> True) Then
                    Me.KeyField = value
                    Me.RaisePropertyChanged("Key")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' As a Short, the count is limited to -32768 through 32767. Assigning a larger Integer
        ''' fails the conversion under Option Strict unless the caller casts explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RegisteredStations() As Short
            Get
                Return Me.RegisteredStationsField
            End Get
            Set
                If (Me.RegisteredStationsField.Equals(value) <> True) Then
                    Me.RegisteredStationsField = value
                    Me.RaisePropertyChanged("RegisteredStations")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ValidThrough() As Date
            Get
                Return Me.ValidThroughField
            End Get
            Set
                ' Date.Equals compares ticks only. A value with the same ticks but a different
                ' Kind counts as unchanged, is not stored, and raises no event.
                If (Me.ValidThroughField.Equals(value) <> True) Then
                    Me.ValidThroughField = value
                    Me.RaisePropertyChanged("ValidThrough")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' VB declares a hidden PropertyChangedEvent delegate field behind this event, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Every changing setter calls this method after storing the new value, so handlers always
        ''' read the updated property.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local first means a handler removed between the check and
            ' the call cannot leave a null delegate to be invoked.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                ' The name passed in must match the property name exactly. Listeners such as data
                ' bindings use it to decide which property to refresh.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Device follows the same pattern as Registration. Each of its DataMember setters stores only
    ''' a changed value and then raises PropertyChanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Device", [Namespace]:="http://schemas.datacontract.org/2004/07/RegistrationService"),  _
     System.SerializableAttribute()>  _
    Public Class Device
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' DeviceChanges is a Short, so it can hold values from -32768 through 32767.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeviceChangesField As Short
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeviceKeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As Integer
        
        ''' <summary>
        ''' RegistrationField points back to the owning Registration, while Registration.Devices
        ''' points forward. A graph built this way references itself in both directions.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegistrationField As Registration
        
        ''' <summary>
        ''' RegistrationId is stored apart from RegistrationField. Assigning the Registration object
        ''' does not copy its Id here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegistrationIdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationNumberField As Short
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DeviceChanges() As Short
            Get
                Return Me.DeviceChangesField
            End Get
            Set
                If (Me.DeviceChangesField.Equals(value) <> True) Then
                    Me.DeviceChangesField = value
                    Me.RaisePropertyChanged("DeviceChanges")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DeviceKey() As String
            Get
                Return Me.DeviceKeyField
            End Get
            Set
                ' As in Registration, strings are compared by reference. A distinct copy of the
                ' same DeviceKey text still raises "DeviceKey".
                If (Object.ReferenceEquals(Me.DeviceKeyField, value) <> True) Then
                    Me.DeviceKeyField = value
                    Me.RaisePropertyChanged("DeviceKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                If (Me.IdField.Equals(value) <> True) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Registration() As Registration
            Get
                Return Me.RegistrationField
            End Get
            Set
                ' Reassigning the same Registration instance raises nothing. Pointing the Device
                ' at a different instance, or at Nothing, raises "Registration".
                If (Object.ReferenceEquals(Me.RegistrationField, value) <> True) Then
                    Me.RegistrationField = value
                    Me.RaisePropertyChanged("Registration")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RegistrationId() As Integer
            Get
                Return Me.RegistrationIdField
            End Get
            Set
                If (Me.RegistrationIdField.Equals(value) <> True) Then
                    Me.RegistrationIdField = value
                    Me.RaisePropertyChanged("RegistrationId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StationNumber() As Short
            Get
                Return Me.StationNumberField
            End Get
            Set
                ' StationNumber is a Short, like RegisteredStations on Registration. Unchanged
                ' values raise no event.
                If (Me.StationNumberField.Equals(value) <> True) Then
                    Me.StationNumberField = value
                    Me.RaisePropertyChanged("StationNumber")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' This works the same as the Registration helper: the local copy guards against a
            ' handler being removed between the null check and the call.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
