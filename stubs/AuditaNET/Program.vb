' Stand-in for AuditaNET.exe, the separate AuditaNET program that CancelaNET starts from its own
' folder (005 CLS_CancelacionesPendientes_BAL.EnviarUUIDAuditaNEt, 007/012 forms) as
' AuditaNET.exe <login> <password> ANED <ProjectId> <UUID,UUID,...> to have AuditaNET download the
' XML of those invoices. The real program can't be had here: this one checks the command line,
' prints the request it received and exits (0 = accepted, 1 = a malformed command line), so the
' callers run to the end.
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 5 OrElse args(2) <> "ANED" Then
            Console.Error.WriteLine("Uso: AuditaNET.exe <usuario> <contraseña> ANED <ProyectoId> <UUIDs>")
            Return 1
        End If
        Dim uuids = args(4).Split(","c).Where(Function(u) Not String.IsNullOrWhiteSpace(u)).ToList()
        Console.WriteLine($"ANED proyecto {args(3)}: {uuids.Count} UUID(s) {String.Join(",", uuids)}")
        Return 0
    End Function
End Module
