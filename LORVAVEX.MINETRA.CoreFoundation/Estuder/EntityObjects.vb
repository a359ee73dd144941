Namespace Estuder.EntityObjects

    ''' <summary>Mail server and client settings of the project (Estuder table dbCONFIG99, one row).</summary>
    Public Class CLS_EstuderConfigurationInfo
        Public Property ClientName As String = String.Empty
        Public Property SmtpServer As String = String.Empty
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String = String.Empty
        Public Property SmtpPass As String = String.Empty
        Public Property SmtpSSL As Boolean
        ''' <summary>Administrators' addresses separated by ';'.</summary>
        Public Property AdministratorEmail As String = String.Empty
        Public Property LicenseSerial As String = String.Empty
    End Class

    ''' <summary>An entry of the menu tree (Estuder table DBNIVMEN00).</summary>
    Public Class CLS_MenuInfo
        ''' <summary>ID.</summary>
        Public Property Id As Integer
        ''' <summary>IDPADRE00, 0 for a root entry.</summary>
        Public Property ParentId As Integer
        ''' <summary>CLAVES00, the fixed code some entries are created with.</summary>
        Public Property Code As String = String.Empty
        ''' <summary>OPCION00, the caption.</summary>
        Public Property OptionName As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ProgramCode As String = String.Empty
        Public Property UniqueName As String = String.Empty
        ''' <summary>TIPO00: 0 a menu item (folder), 1 an option that runs something.</summary>
        Public Property MenuType As Integer
    End Class

    ''' <summary>
    ''' What an option runs (Estuder table dbdbfile01): an assembly (OptionType DLL or EXE, with its
    ''' parameters) or an element by id (OptionType DASHBOARD, REPORT...).
    ''' </summary>
    Public Class CLS_MenuOptionInfo
        Public Property Id As Integer
        Public Property MenuId As Integer
        Public Property OptionType As String = String.Empty
        Public Property AssemblyPath As String = String.Empty
        Public Property Parameters As String = String.Empty
        Public Property OptionId As Integer
        Public Property Icon As Byte()
        Public Property UrlDocumentation As String = String.Empty
        Public Property ProgramCode As String = String.Empty
    End Class

    ''' <summary>A ribbon element (Estuder table dbRibbonConfiguration).</summary>
    Public Class CLS_RibbonConfigurationInfo
        Public Property Id As Integer
        Public Property ParentId As Integer
        ''' <summary>0 page, 1 group, 2 item (an item points at a menu option).</summary>
        Public Property ItemType As Integer
        Public Property Descripcion As String = String.Empty
        Public Property ProgramCode As String = String.Empty
        Public Property MenuOptionId As Integer
        Public Property Order As Integer
    End Class

End Namespace
