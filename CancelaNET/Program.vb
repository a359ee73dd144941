Imports CancelaNETWinForms.Classes
Imports LORVAVEX.PROCNASA

''' <summary>
''' Start of CancelaNET.exe. "login password KEY [params...]" runs one option through 012's
''' CLS_Execute, as the relaunch from xCNM100010 expects (it hands the password in the variable
''' CANCELANET_PASSWORD instead), and shows the message it returns;
''' "login password" logs the user in the same way and opens the main window xCNM100010.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(args As String())
        ' The code reads and writes dates in Mexico's format (dd/MM/yyyy, from ToShortDateString).
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("es-MX")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Dim message As String = Run(args)
        If Not String.IsNullOrEmpty(message) Then
            MessageBox.Show(message, "CancelaNET", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Runs the command line and returns the message to show (empty when there is none). With
    ''' the login alone, the dispatcher's login answers "no option given" once the user is
    ''' logged in (gUsuario set); then the main window opens.
    ''' </summary>
    Public Function Run(args As String()) As String
        [GLOBAL].gUsuario = Nothing
        ' A relaunch from the program's own screens leaves the password off its command line and
        ' hands it in this variable, which is cleared so that it reaches no later start.
        Dim password As String = Environment.GetEnvironmentVariable("CANCELANET_PASSWORD")
        If password IsNot Nothing AndAlso args.Length > 0 Then
            Environment.SetEnvironmentVariable("CANCELANET_PASSWORD", Nothing)
            args = {args(0), password}.Concat(args.Skip(1)).ToArray()
        End If
        Dim execute As New CLS_Execute
        Dim result As String = CStr(execute.ExecuteOption(Nothing, String.Join(" ", args), AppDomain.CurrentDomain.BaseDirectory))
        If args.Length = 2 AndAlso [GLOBAL].gUsuario IsNot Nothing AndAlso String.Equals([GLOBAL].gUsuario.Login, args(0), StringComparison.OrdinalIgnoreCase) Then
            Application.Run(New Forms.xCNM100010)
            Return String.Empty
        End If
        Return result
    End Function

End Module
