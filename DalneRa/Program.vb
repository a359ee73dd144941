Imports LORVAVEX.PROCNASA

''' <summary>
''' Start of DalneRa.exe: "DalneRa.exe &lt;login&gt; &lt;password&gt;". Reads the connection settings
''' (Lorvavex.ini in the program's folder), logs the user in through PROCNASA and opens the menu
''' BM101110, which ends the program when no user is logged in.
''' </summary>
Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Try
            [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", Application.StartupPath)
            [GLOBAL].CONFIG.Read()
            If args.Length > 1 AndAlso Classes.CLS_USUARIO.ExistUsuario_(args(0), args(1)) Then
                [GLOBAL].gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_(args(0))
            End If
        Catch ex As Exception
            Console.Error.WriteLine("DalneRa: " & ex.Message)
        End Try
        Application.Run(New BM101110)
    End Sub
End Module
