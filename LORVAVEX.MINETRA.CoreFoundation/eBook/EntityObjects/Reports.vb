Namespace eBook.EntityObjects

    ''' <summary>A report (table dbConf_Reportes): a query run through its stored procedure.</summary>
    Public Class CLS_ReportInfo

        Public Enum eReportType
            eListado = 0
            eCrystal = 1
        End Enum

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ReportType As eReportType
        ''' <summary>Body of the report's procedure; its @names are the questions' FilterName.</summary>
        Public Property SQLStatement As String = String.Empty
        Public Property StoredProcedure As String = String.Empty
        ''' <summary>Dashboard (tablero) the report belongs to, 0 none.</summary>
        Public Property Tablero As Integer
        ''' <summary>Whether the table check (CHK) may rewrite the report; True for a new one.</summary>
        Public Property ActualizarPorChk As Boolean = True
    End Class

    ''' <summary>A parameter the user is asked before a report runs.</summary>
    Public Class CLS_ReportQuestionInfo
        Public Property FilterName As String = String.Empty
        Public Property FilterPrompt As String = String.Empty
        ''' <summary>TEXTO, FECHA or NUMERO.</summary>
        Public Property FieldType As String = "TEXTO"
        Public Property CompareOperator As String = String.Empty
        Public Property DefaultValue As String = String.Empty
        Public Property Obligatorio As Boolean
        Public Property SoloLectura As Boolean
        ''' <summary>Help (dbTabEst) offered for the answer, 0 none.</summary>
        Public Property HelpId As Integer
    End Class

    ''' <summary>A help list (table dbTabEst): the values a field may take, listed by a query.</summary>
    Public Class CLS_TabEstInfo
        Public Property Id As Integer
        ''' <summary>The help's name, for example AYUDA-MotivoCancelacionCFDIv4.</summary>
        Public Property Description As String = String.Empty
        ''' <summary>Query listing the values; its first column is the value returned.</summary>
        Public Property SqlStatement As String = String.Empty
        Public Property KeyField As String = String.Empty
    End Class

End Namespace

Namespace eBook.EntityObjects.InternalBooks

    Public Class CLS_DashboardQuestionInfo
        Inherits CLS_ReportQuestionInfo
    End Class

    ''' <summary>A dashboard (table dbEfConf20) defined by an XML layout.</summary>
    Public Class CLS_DashboardInfo

        Public Enum eDashboardType
            eTablero = 0
            eReporte = 1
        End Enum

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property XMLName As String = String.Empty
        Public Property XMLContent As String = String.Empty
        Public Property DashboardType As eDashboardType
        ''' <summary>Whether the table check (CHK) may rewrite the dashboard; True for a new one.</summary>
        Public Property UpdateByChk As Boolean = True
    End Class

    Public Class CLS_OptionTypeInfo
        Public Enum eMinetraElement
            eMinetraOption = 0
            eMinetraProcess = 1
        End Enum
    End Class

    ''' <summary>A button of a dashboard (table dbEfConf20Btn) that runs a program on the selected row.</summary>
    Public Class CLS_ButtonInfo

        Public Enum eType
            Ejecutable = 0
            Reporte = 1
        End Enum

        Public Property Id As Integer
        ''' <summary>Dashboard the button belongs to.</summary>
        Public Property IdConfiguracion As Integer
        Public Property Code As String = String.Empty
        Public Property Prompt As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ProcessType As eType
        Public Property ExeFullPath As String = String.Empty
        Public Property ExeParameters As String = String.Empty
        Public Property Order As Short
        Public Property ProgramName As String = String.Empty
        Public Property ProgramSectionName As String = String.Empty
        Public Property IconPath As String = String.Empty
        Public Property MinetraOptionType As CLS_OptionTypeInfo.eMinetraElement
        Public Property Enabled As Boolean = True
    End Class

    ''' <summary>An accounting system (internal book SistemaContable) and the books and report it uses.</summary>
    Public Class CLS_AccountingSystemInfo
        Public Property Id As Integer
        Public Property Clave As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property IdBalanceGeneral As Integer
        Public Property IdBookPolizas As Integer
    End Class

End Namespace
