Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' My.Resources of the CancelaNET layers (Resources.resx): SQL scripts, dashboard XML and
    ''' parameters as text, the SAT status-code book as bytes, images as Bitmaps.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.CancelaNET.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Private Function Image(name As String) As Global.System.Drawing.Bitmap
            Dim data = CType(ResourceManager.GetObject(name, Culture), Byte())
            Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(data))
        End Function

        Friend ReadOnly Property SP_CancelaNet_CancelacionesPendientes() As String
            Get
                Return ResourceManager.GetString("SP_CancelaNet_CancelacionesPendientes", Culture)
            End Get
        End Property

        Friend ReadOnly Property CreateTableSATsellos() As String
            Get
                Return ResourceManager.GetString("CreateTableSATsellos", Culture)
            End Get
        End Property

        Friend ReadOnly Property Get_Report_For_Dashboard_Cancelaciones_Master() As String
            Get
                Return ResourceManager.GetString("Get_Report_For_Dashboard_Cancelaciones_Master", Culture)
            End Get
        End Property

        Friend ReadOnly Property Dashboard_CN_Cancelaciones_EnProceso() As String
            Get
                Return ResourceManager.GetString("Dashboard_CN_Cancelaciones_EnProceso", Culture)
            End Get
        End Property

        Friend ReadOnly Property Dashboard_CN_Cancelaciones_Historico() As String
            Get
                Return ResourceManager.GetString("Dashboard_CN_Cancelaciones_Historico", Culture)
            End Get
        End Property

        Friend ReadOnly Property ParametrosCancelaNET() As String
            Get
                Return ResourceManager.GetString("ParametrosCancelaNET", Culture)
            End Get
        End Property

        Friend ReadOnly Property CodigoEstatusCancelacionSAT() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CodigoEstatusCancelacionSAT", Culture), Byte())
            End Get
        End Property

        Friend ReadOnly Property chart() As Global.System.Drawing.Bitmap
            Get
                Return Image("chart")
            End Get
        End Property

        Friend ReadOnly Property Company() As Global.System.Drawing.Bitmap
            Get
                Return Image("Company")
            End Get
        End Property

        Friend ReadOnly Property Configuration_Wizard() As Global.System.Drawing.Bitmap
            Get
                Return Image("Configuration_Wizard")
            End Get
        End Property

        Friend ReadOnly Property CreateFromSelection_32x32() As Global.System.Drawing.Bitmap
            Get
                Return Image("CreateFromSelection_32x32")
            End Get
        End Property

        Friend ReadOnly Property CustomizeGrid_32x32() As Global.System.Drawing.Bitmap
            Get
                Return Image("CustomizeGrid_32x32")
            End Get
        End Property

        Friend ReadOnly Property Document() As Global.System.Drawing.Bitmap
            Get
                Return Image("Document")
            End Get
        End Property

        Friend ReadOnly Property InsertTableOfCaptions_32x32() As Global.System.Drawing.Bitmap
            Get
                Return Image("InsertTableOfCaptions_32x32")
            End Get
        End Property

        Friend ReadOnly Property Masive() As Global.System.Drawing.Bitmap
            Get
                Return Image("Masive")
            End Get
        End Property

        Friend ReadOnly Property MultiCompany_2() As Global.System.Drawing.Bitmap
            Get
                Return Image("MultiCompany_2")
            End Get
        End Property

        Friend ReadOnly Property NewContact_32x32() As Global.System.Drawing.Bitmap
            Get
                Return Image("NewContact_32x32")
            End Get
        End Property

        Friend ReadOnly Property Search_Document() As Global.System.Drawing.Bitmap
            Get
                Return Image("Search_Document")
            End Get
        End Property

        Friend ReadOnly Property simple_pdf() As Global.System.Drawing.Bitmap
            Get
                Return Image("simple_pdf")
            End Get
        End Property

        Friend ReadOnly Property simple_xml() As Global.System.Drawing.Bitmap
            Get
                Return Image("simple_xml")
            End Get
        End Property

        Friend ReadOnly Property Verification() As Global.System.Drawing.Bitmap
            Get
                Return Image("Verification")
            End Get
        End Property

    End Module

End Namespace
