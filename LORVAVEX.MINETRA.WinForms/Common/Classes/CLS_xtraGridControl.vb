Imports DevExpress.XtraGrid.Views.Grid

Namespace Common.Classes

    ''' <summary>Kinds of saved grid layout; a screen with one grid uses General.</summary>
    Public Enum GridLayoutType
        General = 0
    End Enum

    ''' <summary>
    ''' Saves and restores a grid's layout (columns, order, widths, sorting, grouping) per user,
    ''' screen, layout type and view, as XML files under the user's local application data.
    ''' </summary>
    Public Class CLS_xtraGridControl

        Public Sub SaveDevexpressLayout(ByVal FormName As String, ByVal View As GridView)
            SaveDevexpressLayout(FormName, String.Empty, View)
        End Sub

        Public Sub SaveDevexpressLayout(ByVal FormName As String, ByVal LayoutType As String, ByVal View As GridView)
            Dim FileName As String = LayoutFileName(FormName, LayoutType, View)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
            View.SaveLayoutToXml(FileName)
        End Sub

        Public Sub RestoreDevexpressLayout(ByVal FormName As String, ByVal View As GridView)
            RestoreDevexpressLayout(FormName, String.Empty, View)
        End Sub

        ''' <summary>A layout never saved leaves the grid as designed.</summary>
        Public Sub RestoreDevexpressLayout(ByVal FormName As String, ByVal LayoutType As String, ByVal View As GridView)
            Dim FileName As String = LayoutFileName(FormName, LayoutType, View)
            If IO.File.Exists(FileName) Then View.RestoreLayoutFromXml(FileName)
        End Sub

        Private Shared Function LayoutFileName(ByVal FormName As String, ByVal LayoutType As String, ByVal View As GridView) As String
            Dim Usuario = LORVAVEX.PROCNASA.GLOBAL.gUsuario
            Dim UserName As String = If(Usuario IsNot Nothing AndAlso Not String.IsNullOrEmpty(Usuario.Login), Usuario.Login, Environment.UserName)
            Dim Name As String = String.Join("_", New String() {FormName, LayoutType, View.Name}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            For Each c As Char In IO.Path.GetInvalidFileNameChars()
                Name = Name.Replace(c, "_"c)
                UserName = UserName.Replace(c, "_"c)
            Next
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "LORVAVEX", "Layouts", UserName, Name & ".xml")
        End Function
    End Class
End Namespace
