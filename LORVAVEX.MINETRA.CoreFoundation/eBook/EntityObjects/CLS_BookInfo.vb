Namespace eBook.EntityObjects

    ''' <summary>A book as registered in dbCONF_BLOQ / dbMAESTRA.</summary>
    Public Class CLS_BookInfo

        ''' <summary>ESTATUS of the book: 'A' open (abierto / Activo / Alta), 'C' closed.</summary>
        Public Enum eStatus
            abierto = 0
            Activo = 0
            Alta = 0
            Cerrado = 1
        End Enum

        ''' <summary>CVE_BLOQ.</summary>
        Public Property Id As Integer
        ''' <summary>DES_BLOQ, the name the code looks books up by.</summary>
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Status As eStatus = eStatus.abierto
        ''' <summary>FOL_ACT: the NUM_DOC the next document gets.</summary>
        Public Property ActualFolio As Integer = 1
        Public Property InitialFolio As Integer = 1
        Public Property LastUser As String = String.Empty
        Public Property IsInternalBook As Boolean
        ''' <summary>TAB_ENC; when left empty at creation the header table is named after the book.</summary>
        Public Property HeaderTableName As String = String.Empty
        ''' <summary>TAB_DET; empty for a book without detail section.</summary>
        Public Property DetailTableName As String = String.Empty

    End Class

End Namespace
