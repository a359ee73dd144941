Namespace eBook.BusinessLayer

    ''' <summary>One field of a book template.</summary>
    Public Class CLS_Template_Fields
        ''' <summary>
        ''' CLS_Book.CreateBook uses this as the column name and skips names already among its fixed
        ''' columns.
        ''' </summary>
        Public Property FieldName As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Documentation As String = String.Empty
        ''' <summary>TEXTO, CLAVE, FECHA, NUMERO, SINO, ARCHIVO or MEMO.</summary>
        Public Property FieldType As String = "TEXTO"
        ''' <summary>
        ''' Sets the column size through ColumnType. CLAVE defaults to 50 and is capped at 4000,
        ''' other text defaults to 255, and anything over 4000 becomes nvarchar(max).
        ''' </summary>
        Public Property Length As Integer
        Public Property isMandatory As Boolean
        Public Property Read_Only As Boolean
        Public Property isPassword As Boolean
        Public Property MultiLine As Boolean
        Public Property Letter As String = String.Empty
        ''' <summary>'E' header (encabezado), 'D' detail.</summary>
        Public Property SectionType As Char = "E"c
        Public Property TabIndex As Integer
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Width As Integer
        Public Property DefaultValue As String = String.Empty
    End Class

    Public Class CLS_Template
        Public Property Description As String = String.Empty
        Public Property Version As String = String.Empty
        ''' <summary>
        ''' Starts as an empty list, and CreateBook still treats Nothing as no fields.
        ''' </summary>
        Public Property Fields As eBOOK.BusinessLayer.CLS_Template_Field_Collection = New eBOOK.BusinessLayer.CLS_Template_Field_Collection()
    End Class

    ''' <summary>What a module declares for one of its books: the book, its template and who owns it.</summary>
    Public Class CLS_BookStructure
        ''' <summary>
        ''' Stored in ENSAMBLADO when the book is first registered, with Nothing stored as empty.
        ''' </summary>
        Public Property AssemblyName As String
        ''' <summary>
        ''' CLS_AssemblyStructure skips structures whose BookInfo is Nothing.
        ''' </summary>
        Public Property BookInfo As EntityObjects.CLS_BookInfo
        Public Property Description As String
        ''' <summary>
        ''' Its Version is stored in VERSION, and Nothing gives a book with only the fixed columns.
        ''' </summary>
        Public Property Template As CLS_Template

        Public Sub New(assemblyName As String, bookInfo As EntityObjects.CLS_BookInfo, description As String, template As CLS_Template)
            Me.AssemblyName = assemblyName
            Me.BookInfo = bookInfo
            Me.Description = description
            Me.Template = template
        End Sub
    End Class

End Namespace

Namespace eBOOK.BusinessLayer

    ''' <summary>
    ''' VB namespace names ignore case, so eBOOK.BusinessLayer is the same namespace as
    ''' eBook.BusinessLayer above.
    ''' </summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of eBook.BusinessLayer.CLS_Template_Fields)
    End Class

End Namespace
