''' <summary>Folios bought from the PAC against folios already used.</summary>
Public Class CLS_FoliosControlInfo
    Public Property Id As Integer
    Public Property FoliosComprados As Double
    Public Property FolioConsumidos As Double
End Class
