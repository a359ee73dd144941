' Stand-in for eFacturas.exe, the separate invoicing program that DalneRa's ERP account detail
' (013 frmDesgloseCuentasERPcarone, "Ver factura") starts from its folder as
' eFacturas.exe <login> <password> CCB4 <RFC emisor><RFC receptor> and waits for, to show an
' invoice. The real program can't be had here: this one checks the command line, prints the request
' it received and exits (0 = accepted, 1 = a malformed command line), so the caller runs on.
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 3 OrElse args(2) <> "CCB4" Then
            Console.Error.WriteLine("Uso: eFacturas.exe <usuario> <contraseña> CCB4 [RFCs]")
            Return 1
        End If
        Console.WriteLine($"CCB4 usuario {args(0)}: {If(args.Length > 3, args(3), "")}")
        Return 0
    End Function
End Module
