''' <summary>An operation type of the invoice books: its CFDI type and the report that prints it.</summary>
Public Class CLS_TipoComprobanteInfo
    Public Property Id As Integer
    Public Property Clave As Integer
    Public Property Descripcion As String = String.Empty
    Public Property TipoCFD As TypeCFD = TypeCFD.Ingreso
    ''' <summary>"Rpt" when the report is a Crystal report, else empty.</summary>
    Public Property ReportType As String = String.Empty
    Public Property Report As String = String.Empty
End Class
