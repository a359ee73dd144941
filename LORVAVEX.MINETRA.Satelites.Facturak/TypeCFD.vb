''' <summary>The CFDI types; the first letter is the TipoDeComprobante code (I, E, T, N, P).</summary>
Public Enum TypeCFD As Integer
    Ingreso = 1
    Egreso = 2
    Traslado = 3
    Nomina = 4
    Pago = 5
End Enum
