''' <summary>A series of the series book and the next folio it hands out.</summary>
Public Class CLS_SerieInfo
    Public Property Id As Integer
    Public Property BookId As Integer
    Public Property Serie As String = String.Empty
    Public Property Descripcion As String = String.Empty
    Public Property NextFolio As Long
End Class
