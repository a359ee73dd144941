' Holds the general block of the cancellation settings document: retry counts and intervals,
' automatic mode, rejection windows, which cancellation searches to run, an admin address, a data
' source and two selection flags. Each setting is a plain property over a backing field, and the
' field's initializer supplies the value that a newly created settings file receives.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace EntityObjects
<Serializable()>
<DebuggerStepThrough()>
<GeneratedCodeAttribute("xsd", "4.0.30319.33440")>
<XmlTypeAttribute(AnonymousType:=True)>
Public Class CancelacionConfigGeneralConfig
    Inherits Object

    ''' <summary>
    ''' A new file receives these defaults: TimeAttemp 15, Attemps 3, TimeInterval 5, AfterHour 24,
    ''' RejectPrevious and RejectAfterHours 0, TypeRejectPrevious Hour, all flags False and all
    ''' strings empty.
    ''' </summary>
    Private timeAttempField As Integer = 15
    Private attempsField As Integer = 3
    Private timeIntervalField As Integer = 5
    Private automaticEnabledField As Boolean = False
    Private afterHourField As Integer = 24
    Private rejectPreviousField As Integer = 0
    Private typeRejectPreviousField As String = "Hour"
    Private rejectAfterHoursField As Integer = 0
    Private searchForSupplierCancellationField As Boolean = False
    Private searchForClientCancellationField As Boolean = False
    Private adminEmailField As String = String.Empty
    Private dataSourceToFill As String = String.Empty

    ''' <summary>
    ''' XmlSerializer uses property names as element names, so renaming TimeAttemp or Attemps
    ''' changes the XML. An existing file's old element would then be ignored on load, and the
    ''' property would keep its field default.
    ''' </summary>
    <XmlElementAttribute(DataType:="int")>
    Public Property TimeAttemp() As Integer
        Get
            Return Me.timeAttempField
        End Get
        Set
            Me.timeAttempField = value
        End Set
    End Property

    <XmlElementAttribute(DataType:="int")>
    Public Property Attemps() As Integer
        Get
            Return Me.attempsField
        End Get
        Set
            Me.attempsField = value
        End Set
    End Property

    <XmlElementAttribute(DataType:="int")>
    Public Property TimeInterval() As Integer
        Get
            Return Me.timeIntervalField
        End Get
        Set
            Me.timeIntervalField = value
        End Set
    End Property

    Public Property AutomaticEnabled() As Boolean
        Get
            Return Me.automaticEnabledField
        End Get
        Set
            Me.automaticEnabledField = value
        End Set
    End Property

    <XmlElementAttribute(DataType:="int")>
    Public Property AfterHour() As Integer
        Get
            Return Me.afterHourField
        End Get
        Set
            Me.afterHourField = value
        End Set
    End Property

    <XmlElementAttribute(DataType:="int")>
    Public Property RejectPrevious() As Integer
        Get
            Return Me.rejectPreviousField
        End Get
        Set
            Me.rejectPreviousField = value
        End Set
    End Property
    ''' <summary>
    ''' Any string is accepted here, and the code places no limit on the value beyond the Hour
    ''' default.
    ''' </summary>
    Public Property TypeRejectPrevious() As String
        Get
            Return Me.typeRejectPreviousField
        End Get
        Set
            Me.typeRejectPreviousField = value
        End Set
    End Property


    <XmlElementAttribute(DataType:="int")>
    Public Property RejectAfterHours() As Integer
        Get
            Return Me.rejectAfterHoursField
        End Get
        Set
            Me.rejectAfterHoursField = value
        End Set
    End Property

    Public Property SearchForSupplierCancellation() As Boolean
        Get
            Return Me.searchForSupplierCancellationField
        End Get
        Set
            Me.searchForSupplierCancellationField = value
        End Set
    End Property
    Public Property SearchForClientCancellation() As Boolean
        Get
            Return Me.searchForClientCancellationField
        End Get
        Set
            Me.searchForClientCancellationField = value
        End Set
    End Property
    Public Property AdminEmail() As String
        Get
            Return Me.adminEmailField
        End Get
        Set
            Me.adminEmailField = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field has a different name, but the XML element is named DataSource, taken from
    ''' the property.
    ''' </summary>
    Public Property DataSource() As String
        Get
            Return Me.dataSourceToFill
        End Get
        Set
            Me.dataSourceToFill = value
        End Set
    End Property
    ''' <summary>
    ''' These auto-properties have no initializers, so both start False. Because they are public and
    ''' read-write, they are serialized like the other settings.
    ''' </summary>
    Public Property MultipleSelectionMode As Boolean
    Public Property UniqueSupplierSelection As Boolean
End Class
End Namespace
