Namespace BusinessLayer

    ''' <summary>Types shared with the ServerZero host and its clients.</summary>
    Public Class CLS_ServerZeroClient

        ''' <summary>Where a client reaches the ServerZero host (kept as XML in Config\ClientZeroConfig.xml).</summary>
        <Serializable>
        Public Class ConnectionInfo
            Public Property Server As String = String.Empty
            Public Property Port As Integer
        End Class

        ''' <summary>The answer an assembly gives the host: success, a text and its data as DataSet XML.</summary>
        Public Class Response
            Public Property OK As Boolean
            Public Property Description As String = String.Empty
            Public Property Data As String = String.Empty
        End Class

    End Class

End Namespace
