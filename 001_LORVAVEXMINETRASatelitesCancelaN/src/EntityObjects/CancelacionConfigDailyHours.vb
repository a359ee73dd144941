' One entry of the DailyHours list in the cancellation settings, holding a single time value.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace EntityObjects
<Serializable()>
<XmlTypeAttribute(AnonymousType:=True)>
<GeneratedCodeAttribute("xsd", "4.0.30319.33440")>
<DebuggerStepThrough()>
Public Class CancelacionConfigDailyHours
    Inherits Object

    Private hourField As Date

    ''' <summary>
    ''' DataType time writes only the time of day to XML, so any date part of Hour is not saved.
    ''' </summary>
    <XmlElementAttribute(DataType:="time")>
    Public Property Hour() As Date
        Get
            Return Me.hourField
        End Get
        Set
            Me.hourField = value
        End Set
    End Property
End Class
End Namespace
