Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' Notifications of the processes the ServerZero host runs (CNDP pending cancellations, CNCSA
    ''' invoices without acuse). Each run is recorded in NotificacionesProceso (outcome, counters,
    ''' attached file names) with its detail rows in NotificacionesProcesoDet, for the host to send;
    ''' the processes offered are listed in Notificaciones.
    ''' </summary>
    Public Class CLS_Notifications_BAL

        ''' <summary>
        ''' Each row is a pair: column 0 is the Clave and column 1 the Descripcion. A row added here
        ''' is registered the next time either verify method runs.
        ''' </summary>
        Private Shared ReadOnly DefaultNotifications As String(,) = {
            {"CNDP", "Cancelaciones pendientes"},
            {"CNCSA", "Comprobantes cancelados sin acuse"}}

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' This only captures the key and start time in memory. Nothing reaches the database until
        ''' EndProcess.
        ''' </summary>
        Public Function StartProcess(ExecutionKey As String) As CLS_StartProcess_Info
            Return New CLS_StartProcess_Info With {.ExecutionKey = ExecutionKey, .StartDate = Now}
        End Function

        ''' <summary>Records the run and its detail rows; returns the run's Id.</summary>
        Public Function EndProcess(Start As CLS_StartProcess_Info, Result As CLS_ResultadoProceso_Info) As Integer
            ' The insert and SELECT MAX(Id) run as one batch, and the Id returned is the highest
            ' in the table at that moment. A Nothing Start stores a null ExecutionKey and uses the
            ' current time for FechaInicio.
            Dim id = CInt(Facturak.DataLayer.Sql.Scalar(ConnectionString,
                "INSERT INTO NotificacionesProceso (ExecutionKey, Clave, FechaInicio, FechaFin, Exito, Descripcion, Data0, Data1, ArchivosAdjuntos) " &
                "VALUES (@key, @clave, @inicio, @fin, @exito, @descripcion, @data0, @data1, @archivos); SELECT MAX(Id) FROM NotificacionesProceso",
                "@key", Start?.ExecutionKey, "@clave", Result.ProcessKey, "@inicio", If(Start?.StartDate, Now), "@fin", Now,
                "@exito", Result.SuccessExecution, "@descripcion", Result.Description, "@data0", Result.Data0, "@data1", Result.Data1,
                "@archivos", Result.AttachedFiles))
            ' Each detail row is a separate statement with no transaction. A failure partway
            ' leaves the header and the earlier detail rows stored, and the exception propagates.
            For Each detail In Result.FieldsRelations
                Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing,
                    "INSERT INTO NotificacionesProcesoDet (IdProceso, ExecutionKey, Data0, Data1, Data2, Data3, Data4, Data5, Data6, Data7, Data8, Data9) " &
                    "VALUES (@id, @key, @d0, @d1, @d2, @d3, @d4, @d5, @d6, @d7, @d8, @d9)",
                    "@id", id, "@key", detail.DetExecutionKey, "@d0", detail.DetData0, "@d1", detail.DetData1, "@d2", detail.DetData2,
                    "@d3", detail.DetData3, "@d4", detail.DetData4, "@d5", detail.DetData5, "@d6", detail.DetData6,
                    "@d7", detail.DetData7, "@d8", detail.DetData8, "@d9", detail.DetData9)
            Next
            Return id
        End Function

        ''' <summary>Creates the notification tables when missing and lists this module's processes.</summary>
        Public Sub verifyDefaultNotifications()
            ' The IF NOT EXISTS guards make the setup repeatable. An existing table is left as it
            ' is, even if its columns differ; the header's Data0 and Data1 hold 100 characters,
            ' the detail's 250.
            Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing, "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'NotificacionesProceso') " &
                "CREATE TABLE NotificacionesProceso (Id int IDENTITY(1,1) PRIMARY KEY, ExecutionKey nvarchar(100) NULL, Clave nvarchar(50) NOT NULL, " &
                "FechaInicio datetime NULL, FechaFin datetime NULL, Exito bit NOT NULL, Descripcion nvarchar(max) NULL, Data0 nvarchar(100) NULL, " &
                "Data1 nvarchar(100) NULL, ArchivosAdjuntos nvarchar(max) NULL)")
            Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing, "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'NotificacionesProcesoDet') " &
                "CREATE TABLE NotificacionesProcesoDet (IdProceso int NOT NULL, ExecutionKey nvarchar(100) NULL, Data0 nvarchar(250) NULL, " &
                "Data1 nvarchar(250) NULL, Data2 nvarchar(250) NULL, Data3 nvarchar(250) NULL, Data4 nvarchar(250) NULL, Data5 nvarchar(250) NULL, " &
                "Data6 nvarchar(250) NULL, Data7 nvarchar(250) NULL, Data8 nvarchar(250) NULL, Data9 nvarchar(250) NULL)")
            ' This also creates the Notificaciones table if it is missing.
            AddDefaultNotifications(ConnectionString)
        End Sub

        ''' <summary>Lists this module's processes in the corporate (MinetraCorp) database too, when one is configured.</summary>
        Public Sub verifyDefaultNotificationsMinetraCorp()
            ' With no corporate configuration, or no database name in it, the method returns
            ' quietly and writes nothing.
            Dim corp = PROCNASA.GLOBAL.CONFIG_CORP
            If corp Is Nothing OrElse String.IsNullOrWhiteSpace(corp.DbMinetraDataBase) Then Return
            AddDefaultNotifications(PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(corp.Server, corp.Username, corp.Password, corp.DbMinetraDataBase))
        End Sub

        ''' <summary>
        ''' The method is shared and takes the connection string, so the same code serves both the
        ''' system database and the corporate one.
        ''' </summary>
        Private Shared Sub AddDefaultNotifications(connectionString As String)
            Facturak.DataLayer.Sql.Execute(connectionString, Nothing, "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'Notificaciones') " &
                "CREATE TABLE Notificaciones (Clave nvarchar(50) NOT NULL PRIMARY KEY, Programa nvarchar(50) NOT NULL, Descripcion nvarchar(250) NULL)")
            ' GetLength(0) is the number of rows, two here.
            For i = 0 To DefaultNotifications.GetLength(0) - 1
                ' A Clave already present is skipped, so an existing row's description is never
                ' overwritten. New rows always get Programa 'CancelaNET'.
                Facturak.DataLayer.Sql.Execute(connectionString, Nothing, "IF NOT EXISTS (SELECT * FROM Notificaciones WHERE Clave = @clave) " &
                    "INSERT INTO Notificaciones (Clave, Programa, Descripcion) VALUES (@clave, 'CancelaNET', @descripcion)",
                    "@clave", DefaultNotifications(i, 0), "@descripcion", DefaultNotifications(i, 1))
            Next
        End Sub

    End Class

End Namespace
