' My.Resources of this project: the images its designers name (blank placeholders in Resources.resx).
Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Public Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager(GetType(Resources).Namespace.Substring(0, GetType(Resources).Namespace.Length - ".My.Resources".Length) & ".Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public ReadOnly Property AddIcon24x24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddIcon24x24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Clipboard_Refresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Clipboard_Refresh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property DelIcon24x24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DelIcon24x24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Documents_Check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Documents_Check", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Documents_Delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Documents_Delete", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Documents_Search() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Documents_Search", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Symbol_Check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Check", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Symbol_Check_2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Check_2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Symbol_Delete_12x12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Delete_12x12", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property _2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property _4() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_4", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property _5() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_5", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property _6() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_6", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property projectfile_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("projectfile_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property projectfile_32x32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("projectfile_32x32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
