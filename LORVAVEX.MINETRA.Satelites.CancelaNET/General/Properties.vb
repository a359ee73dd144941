' Exposes a fixed default sender address as a read-only module property.
Namespace General
Public Module Properties
    Public ReadOnly Property DefaultSender As String
        Get
            Return "notificaciones@correo.example"
        End Get
    End Property
End Module
End Namespace
