Namespace EntityObjects
''' <summary>
''' One row of the BackOffice_Config book (see DataLayer.CLS_BackOfficeConfig_DAO for the column of
''' each property). BookFormula is the only text column; the others hold numbers (book and
''' dashboard ids, account numbers). A new object holds zeros and an empty text.
''' </summary>
Public Class CLS_BackOfficeConfigInfo
    Public Property Id As Integer
    Public Property PlantillaComun As Integer
    Public Property BookFormula As String = String.Empty
    Public Property BookEmpresas As Integer
    Public Property BookUENs As Integer
    Public Property BookTendencias As Integer
    Public Property BookComparativo As Integer
    Public Property TableroMenuTendencias As Integer
    Public Property TableroMenuSucursOrders As Integer
    Public Property CuentaHabDisponibles As Integer
    Public Property CuentaHabOcupadas As Integer
    Public Property BookCalcVariacion As Integer
    Public Property TableroMenuConsejo As Integer
End Class
End Namespace
