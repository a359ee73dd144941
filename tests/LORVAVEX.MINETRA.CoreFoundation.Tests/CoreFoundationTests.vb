Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports Xunit

''' <summary>
''' The book layer, the Estuder menu and the project lookups as the parts call them, against the
''' SQL Server stand-in (CANCELANET_SQL_PORT / _USER / _PASSWORD) on fresh catalogs made from
''' sql/eBook.sql and sql/Estuder.sql. One class, so the tests (which share GLOBAL.CONFIG) run in turn.
''' </summary>
Public Class CoreFoundationTests

    ''' <summary>
    ''' Root must be declared before Ready: shared field initializers run in textual order, and
    ''' CreateProject reads Root to find the SQL scripts. With the two lines swapped, Root would
    ''' still be Nothing there.
    ''' </summary>
    Private Shared ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' The whole catalog setup runs as part of this field's initialization, once for the class and
    ''' after Root is known.
    ''' </summary>
    Private Shared ReadOnly Ready As Boolean = CreateProject()

    ''' <summary>
    ''' Starts at the test binaries' folder and climbs parent by parent. The first folder holding
    ''' sql/eBook.sql is taken as the repository root.
    ''' </summary>
    Private Shared Function FindRoot() As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' If no ancestor holds the script, dir ends as Nothing and dir.FullName throws, which
        ' fails the type's initialization.
        While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "sql", "eBook.sql"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    ''' <summary>Points GLOBAL.CONFIG at two new catalogs and creates their tables from the scripts.</summary>
    Private Shared Function CreateProject() As Boolean
        ' A GUID-named temp folder gives each run its own ini file, so concurrent runs never read
        ' each other's settings.
        Dim folder = Path.Combine(Path.GetTempPath(), "corefoundation-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The first eight hex characters of a new GUID are appended to all three catalog names, so
        ' each run works on its own catalogs.
        Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Server is written as "host,port", the SQL Server connection syntax for a non-default
        ' port. An unset port, user or password variable becomes an empty value, because
        ' concatenating Nothing gives "".
        File.WriteAllLines(Path.Combine(folder, "Lorvavex.ini"), {
            "Server=127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"),
            "Username=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"),
            "Password=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD"),
            "DbSystem=CfSystem" & suffix, "DbEstuder=CfEstuder" & suffix, "DbPass=CfPassword" & suffix, "ProjectCode=1"})
        ' The shared configuration must be replaced and read before any connection string is used,
        ' because every book call in this class goes through [GLOBAL].CONFIG.
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", folder)
        [GLOBAL].CONFIG.Read()
        ' Each script runs against its own catalog: eBook.sql on the system connection and
        ' Estuder.sql on the Estuder connection. They must run before any test creates books or
        ' menus.
        SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(Root, "sql", "eBook.sql")), [GLOBAL].CONFIG.SystemConnectionString)
        SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(Root, "sql", "Estuder.sql")), [GLOBAL].CONFIG.EstuderConnectionString)
        ' The True result exists only so the setup can be a shared field initializer.
        Return True
    End Function

    ''' <summary>A module's table check with one book: header fields Clave (unique), Nombre, Fecha, Importe; detail Linea_.</summary>
    Private Class TestChk
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' A random book name per instance keeps each test's header and detail tables apart inside
        ''' the shared catalog.
        ''' </summary>
        Public BookName As String = "Libro" & Guid.NewGuid().ToString("N").Substring(0, 8)

        ''' <summary>
        ''' Defines one book in the group "Pruebas". Clave is of type CLAVE. The field with
        ''' SectionType "D" goes to the detail table, which the first test finds as the book name
        ''' plus "_DET".
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Dim fields As New CLS_Template_Field_Collection From {
                New CLS_Template_Fields With {.FieldName = "Clave", .FieldType = "CLAVE", .Length = 20},
                New CLS_Template_Fields With {.FieldName = "Nombre", .FieldType = "TEXTO", .Length = 100},
                New CLS_Template_Fields With {.FieldName = "Fecha", .FieldType = "FECHA"},
                New CLS_Template_Fields With {.FieldName = "Importe", .FieldType = "NUMERO"},
                New CLS_Template_Fields With {.FieldName = "Linea_", .FieldType = "TEXTO", .SectionType = "D"c}}
            ' InitialFolio 100 is where document numbering starts. The first test expects
            ' documents 100 and 101, and ActualFolio 102 afterwards.
            Dim info As New CLS_BookInfo With {.Name = BookName, .Description = "Libro de prueba", .InitialFolio = 100}
            Return New List(Of CLS_BookStructure) From {New CLS_BookStructure("Pruebas", info, "Libro de prueba", New CLS_Template With {.Version = "1.0", .Fields = fields})}
        End Function
    End Class

    ''' <summary>
    ''' Runs the table check and expects it to return 1 for its single book, then hands back the
    ''' generated name.
    ''' </summary>
    Private Shared Function NewBook() As String
        Dim chk As New TestChk()
        Assert.Equal(1, chk.ExecuteAssemblyBookStructure())
        Return chk.BookName
    End Function

    ''' <summary>
    ''' Clave is passed as Unico, which is what makes a repeated key fail in the update test. Date
    ''' and amount go in as text, typed Fecha and Numerico.
    ''' </summary>
    Private Shared Function Header(clave As String, nombre As String, fecha As String, importe As String) As List(Of CLS_FieldValues)
        Return New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("Clave", clave, ModEnums.FieldType.Unico),
            New CLS_FieldValues("Nombre", nombre),
            New CLS_FieldValues("Fecha", fecha, ModEnums.FieldType.Fecha),
            New CLS_FieldValues("Importe", importe, ModEnums.FieldType.Numerico)}
    End Function

    <Fact>
    Public Sub BookCreatedByTheTableCheckIsFoundByNameAndNumbersDocumentsFromItsFolio()
        Dim name = NewBook()

        Dim book = New CLS_Book().GetBook(name)
        Assert.True(New CLS_Book().ChkifBookExists(name))
        Assert.Equal(name, New CLS_MAESTRA().GetHeaderTableName(name))
        Assert.Equal(name & "_DET", New CLS_MAESTRA().GetDetailTableName(name))
        Assert.Equal(book.Id, New CLS_Book().GetBookId(name))

        ' Each inner list is one detail row. Two rows are given here, while the second insert
        ' passes Nothing for a document without detail.
        Dim first = Functions.InsertinBook(name, Header("A1", "uno", "2024-01-31", "10.5"), New List(Of List(Of CLS_FieldValues)) From {
                                               New List(Of CLS_FieldValues) From {New CLS_FieldValues("Linea_", "x")},
                                               New List(Of CLS_FieldValues) From {New CLS_FieldValues("Linea_", "y")}})
        Dim second = Functions.InsertinBook(name, Header("A2", "dos", "2024-02-01", "1"), Nothing)

        ' Document numbers are handed out consecutively from the book's InitialFolio.
        Assert.Equal({100, 101}, {first, second})
        ' After two inserts, ActualFolio points at the next unused number: 100 + 2 = 102.
        Assert.Equal(102, New CLS_Book().GetBook(name).ActualFolio)
        ' Detail rows carry their header's NUM_DOC. Ordering by idDet checks that they were stored
        ' in the order given.
        Dim lines = SqlHelper.ExecuteDatatable($"SELECT Linea_ FROM {name}_DET WHERE NUM_DOC = {first} ORDER BY idDet", [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal({"x", "y"}, lines.AsEnumerable().Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub UpdatedDocumentReadsBackWithItsFieldsAndAUniqueValueCannotRepeat()
        Dim name = NewBook()
        ' The returned value is the document number (NUM_DOC), used below both as the update key
        ' and as the filter.
        Dim id = Functions.InsertinBook(name, Header("B1", "antes", "2024-03-01", "5"), Nothing)
        Functions.InsertinBook(name, Header("B2", "otro", "2024-03-02", "6"), Nothing)

        ' UpdateinBook returns the document number when the document exists.
        Assert.Equal(id, Functions.UpdateinBook(name, Header("B1", "después", "2024-03-15", "7.25"), Nothing, id))
        ' The dataset is filtered to the one document by a NUM_DOC condition, so Rows(0) is that
        ' document.
        Dim row = New CLS_BookDataset(name, "NUM_DOC = " & id).HeaderTable.Rows(0)
        Assert.Equal("después", CStr(row("Nombre")))
        ' The text "2024-03-15" comes back as a date, and "7.25" as a number, because of the types
        ' given in Header.
        Assert.Equal(New Date(2024, 3, 15), CDate(row("Fecha")))
        Assert.Equal(7.25, CDbl(row("Importe")))
        ' Document 999 was never created, so the update returns 0 instead of throwing.
        Assert.Equal(0, Functions.UpdateinBook(name, Header("B9", "nadie", "2024-03-15", "1"), Nothing, 999))
        ' B2 already belongs to the second document. Giving it to the first violates the unique
        ' Clave, and the update must throw.
        Assert.ThrowsAny(Of Exception)(Sub() Functions.UpdateinBook(name, Header("B2", "copia", "2024-03-15", "1"), Nothing, id))
    End Sub

    <Fact>
    Public Sub BooksOfATableCheckThatRollsBackAreGone()
        Dim chk As New TestChk()
        ' Opening the connections and transactions and installing them in SqlHelper.CHKConnections
        ' routes the table check's statements through that transaction. This is why the book is
        ' visible inside it.
        Dim connections As New Clases.CLS_CHKConnections()
        connections.StartConnectionsAndTransactions()
        SqlHelper.CHKConnections = connections
        Try
            chk.ExecuteAssemblyBookStructure()
            Assert.True(New CLS_Book().ChkifBookExists(chk.BookName))
        Finally
            ' The rollback is in Finally so the transaction is undone even when the inner
            ' assertion fails.
            connections.CloseWithRollBack()
        End Try

        ' Once rolled back, the book's registration no longer exists in the catalog.
        Assert.False(New CLS_Book().ChkifBookExists(chk.BookName))
        ' ProgressTable is an in-memory table, so it still shows the book as "Creado" even though
        ' the database work was undone.
        Assert.Equal("Creado", CStr(chk.ProgressTable.Rows(0)("Estado")))
    End Sub

    <Fact>
    Public Sub SavedReportRunsThroughItsProcedureWithTheQuestionsAsParameters()
        Dim name = NewBook()
        Functions.InsertinBook(name, Header("D1", "uno", "2024-05-01", "3"), Nothing)
        Functions.InsertinBook(name, Header("D2", "dos", "2024-05-02", "4"), Nothing)
        ' The report's SQL carries an @MINIMO parameter, and its stored procedure name is derived
        ' from the unique book name.
        Dim report As New CLS_ReportInfo With {.Name = "RPT_" & name, .StoredProcedure = "usp_RPT_" & name,
                                               .SQLStatement = $"SELECT Clave FROM {name} WHERE NUM_DOC > 0 AND Importe >= @MINIMO"}
        Dim bal As New CLS_ReportBAL()

        ' Save is given one question whose FilterName matches the parameter in the SQL. The test
        ' then calls the stored procedure with that same name.
        Dim id = bal.Save(report, New List(Of CLS_ReportQuestionInfo) From {New CLS_ReportQuestionInfo With {.FilterName = "@MINIMO", .FieldType = "NUMERO"}})

        Assert.Equal(id, bal.GetReport(report.Name).Id)
        ' With @MINIMO = 4, D1 (Importe 3) is filtered out and D2 (Importe 4) passes the >= test,
        ' so exactly {"D2"} is expected.
        Dim rows = SqlHelper.GetTableFromStoredProcedure(bal.GetReport(id).StoredProcedure, New Hashtable From {{"@MINIMO", 4}}, [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal({"D2"}, rows.AsEnumerable().Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub FileAttachedToADocumentFieldComesBackByteForByte()
        Dim name = NewBook()
        Dim id = Functions.InsertinBook(name, Header("C1", "con archivo", "2024-04-01", "1"), Nothing)
        Dim bookId = New CLS_Book().GetId(name)
        ' The content is 70000 bytes, more than 65536, repeating the values 0 to 250, so a
        ' truncated or reordered copy would not compare equal.
        Dim data = Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        IO.File.WriteAllBytes(file, data)

        Dim attachments As New CLS_FileFieldAttachmentBAL()
        ' The attachment is keyed by book id, section, document number and field name. The same
        ' four values read it back below.
        attachments.UploadFile(bookId, "E", id, "Acuse", "TST", file)

        Assert.Equal(data, attachments.GetFileData(bookId, "E", id, "Acuse"))
        ' Only the file name is expected back, without the temp folder path.
        Assert.Equal(Path.GetFileName(file), attachments.GetFileName(bookId, "E", id, "Acuse"))
        ' The same document with a field that has no attachment yields Nothing.
        Assert.Null(attachments.GetFileData(bookId, "E", id, "OtroCampo"))
    End Sub

    <Fact>
    Public Sub GeneralConfigurationIsSavedAndLoaded()
        Dim bal As New CLS_GeneralConfigBAL()
        ' The configuration book is created from the structure the BAL itself supplies before
        ' anything is loaded or saved.
        Call New CLS_Book().CreateBook(bal.GetBookStructure("Pruebas"))
        Dim config = bal.LoadGeneralConfiguracion()
        config.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.Cfdi_3_3
        config.PSECFDI = CLS_GeneralConfigInfo.ePSECFDI.Finkok
        config.CFDIEnProduccion = True
        bal.Save(config)

        ' A fresh BAL instance is used, so the values must come from the database rather than from
        ' the saved object.
        Dim loaded = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
        ' Both enums are compared as Integer pairs in a single array assertion.
        Assert.Equal({CInt(CLS_GeneralConfigInfo.eCFDVersion.Cfdi_3_3), CInt(CLS_GeneralConfigInfo.ePSECFDI.Finkok)}, {CInt(loaded.CFDVersion), CInt(loaded.PSECFDI)})
        Assert.True(loaded.CFDIEnProduccion)
    End Sub

    <Fact>
    Public Sub ProjectWrittenToProjectsSysIsFoundAndAnUnknownIdIsNot()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sys")
        ' Two projects are written. Only the one with Id 3 carries server and database elements;
        ' the one with Id 8 has only its name.
        IO.File.WriteAllText(file,
            "<Projects><Project><Id>3</Id><ConfigurationName>Matriz</ConfigurationName><EbookServer>127.0.0.1</EbookServer>" &
            "<EbookDatabase>MatrizSys</EbookDatabase></Project><Project><Id>8</Id><ConfigurationName>Sucursal</ConfigurationName></Project></Projects>")
        ' FilePath points the lookup at this file instead of a configured one.
        Dim projects As New CLS_Project With {.FilePath = file}

        ' Lookup is by Id, so the Id 3 entry supplies all three expected values.
        Dim found = projects.GetProjectFromSys(3)
        Assert.Equal({"Matriz", "127.0.0.1", "MatrizSys"}, {found.ConfigurationName, found.EbookServer, found.EbookDatabase})
        ' Id 5 appears in neither project, so the lookup yields Nothing.
        Assert.Null(projects.GetProjectFromSys(5))
    End Sub

    <Fact>
    Public Sub LicenceProxyReportsTheRefusingServiceAsInactiveAndGetsNoProject()
        ' The stub is told which port to use, so the proxy URL below can be built before it starts
        ' listening.
        Dim port = FreePort()
        Dim stub = Process.Start(New ProcessStartInfo("python3", $"""{Path.Combine(Root, "stubs", "LicenseService", "license_service.py")}"" --port {port}") With {.UseShellExecute = False})
        Try
            Dim proxy As New CLS_LicenseServiceProxy With {.ServiceUrl = $"http://127.0.0.1:{port}/"}
            ' Polls up to 50 times, 100 ms apart (about five seconds), until a TCP connect
            ' succeeds. If it never does, the loop just ends and the assertions run anyway.
            For i = 1 To 50
                Try
                    Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            ' The stub is listening, yet the proxy is expected to report the service as inactive
            ' and to return no project.
            Assert.False(proxy.LicenseServiceActive())
            Assert.Null(proxy.GetProject(3))
        Finally
            ' Kill is in Finally so the python process never outlives the test, whatever the
            ' assertions do.
            stub.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub MenuEntriesWrittenByTheTableCheckAreReadBackUnderTheirRoot()
        ' A random program name keeps this test's menu entries apart from any others in the
        ' Estuder catalog.
        Dim program = "Prog" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim menu As New CLS_MENU()
        ' Parent 0 makes this entry a root; the folder and the option then hang under it.
        Dim root = menu.CreateMenuItem("9900010001", 0, program, "", program)
        Dim folder = menu.CreateMenuItem(root, "Procesos", "", program)
        Dim opt = menu.CreateMenuOption("9900020002", folder, "Verificación de Tablas", "", "EXE", "CancelaNET.exe", "&USR &PASS CHK", Nothing, "", program)

        ' Creating a root with the same code again is expected to return the existing id rather
        ' than add a duplicate.
        Assert.Equal(root, menu.CreateMenuItem("9900010001", 0, program, "", program))
        ' Searching by program name with ParentId 0 is expected to return the whole tree in
        ' creation order: root, folder, option.
        Dim entries = menu.FindBy(New CLS_MenuInfo With {.OptionName = program, .ParentId = 0})
        Assert.Equal({root, folder, opt}, entries.Select(Function(m) m.Id).ToArray())
        Assert.Equal("&USR &PASS CHK", menu.GetMenuOption(opt).Parameters)
        Dim ribbonOptions = New CLS_RibbonConfiguration().GetOptionMenu()
        ' DataTable.Select takes a filter expression; Assert.Single demands exactly one row with
        ' that caption and id.
        Assert.Single(ribbonOptions.Select($"Opcion = 'Verificación de Tablas' AND Id = {opt}"))
    End Sub

    Private Shared Function FreePort() As Integer
        ' Binding to port 0 lets the operating system choose a free port. Stopping the listener
        ' releases it for the stub.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

End Class
