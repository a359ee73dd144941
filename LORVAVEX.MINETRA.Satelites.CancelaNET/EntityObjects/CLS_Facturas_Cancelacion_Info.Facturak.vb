Imports FacturakInfo = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info

Namespace EntityObjects

    ''' <summary>
    ''' The same cancellation request as Facturak's CLS_FacturasCancelacion_Info, whose business
    ''' object (Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL) reads and saves it: 005's code
    ''' hands this entity to that object and takes its answers into this entity. The conversions
    ''' copy the properties both classes have, by name, and the detail lines.
    ''' </summary>
    Partial Public Class CLS_Facturas_Cancelacion_Info

        Public Shared Widening Operator CType(value As FacturakInfo) As CLS_Facturas_Cancelacion_Info
            If value Is Nothing Then Return Nothing
            Dim result As New CLS_Facturas_Cancelacion_Info
            CopyProperties(value, result)
            If value.Details IsNot Nothing Then
                result.Details = value.Details.Select(Function(d) CopyProperties(d, New DetailsInfo)).ToList()
            End If
            Return result
        End Operator

        Public Shared Widening Operator CType(value As CLS_Facturas_Cancelacion_Info) As FacturakInfo
            If value Is Nothing Then Return Nothing
            Dim result As New FacturakInfo
            CopyProperties(value, result)
            If value.Details IsNot Nothing Then
                result.Details = value.Details.Select(Function(d) CopyProperties(d, New FacturakInfo.DetailsInfo)).ToList()
            End If
            Return result
        End Operator

        ''' <summary>Copies each readable property of source to the writable one of the same name in target (enums by number).</summary>
        Private Shared Function CopyProperties(Of T)(source As Object, target As T) As T
            For Each targetProperty In GetType(T).GetProperties().Where(Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
                Dim sourceProperty = source.GetType().GetProperty(targetProperty.Name)
                If sourceProperty Is Nothing OrElse Not sourceProperty.CanRead OrElse sourceProperty.GetIndexParameters().Length > 0 Then Continue For
                Dim value = sourceProperty.GetValue(source)
                Dim targetType = If(Nullable.GetUnderlyingType(targetProperty.PropertyType), targetProperty.PropertyType)
                If value Is Nothing OrElse targetType.IsAssignableFrom(value.GetType()) Then
                    targetProperty.SetValue(target, value)
                ElseIf targetType.IsEnum AndAlso (value.GetType().IsEnum OrElse TypeOf value Is Integer) Then
                    targetProperty.SetValue(target, [Enum].ToObject(targetType, Convert.ToInt32(value)))
                ElseIf TypeOf value Is IConvertible AndAlso Not targetType.IsGenericType Then
                    targetProperty.SetValue(target, Convert.ChangeType(value, targetType))
                End If
            Next
            Return target
        End Function

    End Class

End Namespace

Namespace EntityObjects

    Partial Public Class CLS_Facturas_Cancelacion_Info
        ''' <summary>Who the request is shown on behalf of (the history form sets 1); not stored in the book.</summary>
        Public Property RepresentadoPor As Integer
    End Class

End Namespace
