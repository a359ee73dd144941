Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' The menu tree of the Estuder catalog: entries in DBNIVMEN00 (ID, IDPADRE00, CLAVES00,
    ''' OPCION00, DESCRI00, PROGRAMCODE00, UNIQUENAME00, TIPO00, ICONO00, URLDOC00) and, for an
    ''' option, what it runs in dbdbfile01 (Id, IDPADRE01 = menu ID, Tipo01, TIPOOPC01, ARCHIVO01,
    ''' PARAM01, IDOPCION01, ProgramCode). An entry created with a code (CLAVES00) is created once:
    ''' asking again for the same code and program returns the entry already there.
    ''' </summary>
    Public Class CLS_MENU

        ''' <summary>
        ''' The default is read when the object is built. An empty value later falls back through
        ''' Cs.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        Private ReadOnly Property Cs As String
            Get
                ' Every query in this class uses this, so an empty ConnectionString still reaches
                ' the Estuder catalog.
                Return Db.EstuderCs(ConnectionString)
            End Get
        End Property

        ''' <summary>
        ''' The entries matching every criterion set on the example (Id, ParentId when above 0,
        ''' Code, OptionName, Description, ProgramCode, UniqueName), each followed by all entries
        ''' beneath it. An example with nothing set gives the whole menu.
        ''' </summary>
        Public Function FindBy(MenuInfo As CLS_MenuInfo) As List(Of CLS_MenuInfo)
            ' Each call reads the whole menu table and filters in memory. The full list is also
            ' needed to find children.
            Dim all = ReadAll()
            ' Nothing as the example matches every entry. Id and ParentId take part only when
            ' above 0, so root entries (ParentId 0) cannot be asked for by parent. Strings match
            ' exactly and case-sensitively through Same. {ParentId = 3, ProgramCode = "X"} keeps
            ' the entries directly under 3 with program X.
            Dim matches = all.Where(Function(m) MenuInfo Is Nothing OrElse (
                (MenuInfo.Id <= 0 OrElse m.Id = MenuInfo.Id) AndAlso
                (MenuInfo.ParentId <= 0 OrElse m.ParentId = MenuInfo.ParentId) AndAlso
                Same(MenuInfo.Code, m.Code) AndAlso Same(MenuInfo.OptionName, m.OptionName) AndAlso
                Same(MenuInfo.Description, m.Description) AndAlso Same(MenuInfo.ProgramCode, m.ProgramCode) AndAlso
                Same(MenuInfo.UniqueName, m.UniqueName))).ToList()
            Dim result As New List(Of CLS_MenuInfo)
            ' Matches are taken in ID order, each followed depth-first by its descendants. A match
            ' already added as a descendant of an earlier match is skipped. If 2 and 5 both match
            ' and 5 is under 2, 5 appears once, after 2.
            For Each m In matches
                AddWithChildren(m, all, result)
            Next
            Return result
        End Function

        ''' <summary>A menu item (a folder of options) under ParentId; returns its ID.</summary>
        Public Function CreateMenuItem(ParentId As Integer, Caption As String, Description As String, ProgramCode As String) As Integer
            ' No code is given, so each call inserts a new row even if an identical entry exists.
            Return Insert(New CLS_MenuInfo With {.ParentId = ParentId, .OptionName = Caption, .Description = Description, .ProgramCode = ProgramCode}, Nothing)
        End Function

        Public Function CreateMenuItem(Code As String, ParentId As Integer, Caption As String, Description As String, ProgramCode As String) As Integer
            ' With a code, a second call with the same code and program updates and returns the
            ' existing entry instead of adding one.
            Return Insert(New CLS_MenuInfo With {.Code = Code, .ParentId = ParentId, .OptionName = Caption, .Description = Description, .ProgramCode = ProgramCode}, Nothing)
        End Function

        ''' <summary>An entry from its menu data; with option data it becomes an option.</summary>
        Public Function CreateMenuItem(MenuConfig As CLS_MenuInfo, OptionConfig As CLS_MenuOptionInfo) As Integer
            ' OptionConfig Nothing makes a plain menu item (TIPO00 0). Otherwise an option row is
            ' written too.
            Return Insert(MenuConfig, OptionConfig)
        End Function

        ''' <summary>An option that runs an assembly (OptionType DLL or EXE) with the parameters given.</summary>
        Public Function CreateMenuOption(ParentId As Integer, Caption As String, Description As String, OptionType As String,
                                         AssemblyPath As String, Parameters As String, Icon As Byte(), UrlDocumentation As String,
                                         ProgramCode As String, Optional UniqueName As String = "") As Integer
            ' Assembly options leave OptionId at 0, and UniqueName is stored only on insert.
            Return Insert(New CLS_MenuInfo With {.ParentId = ParentId, .OptionName = Caption, .Description = Description, .ProgramCode = ProgramCode, .UniqueName = UniqueName},
                          New CLS_MenuOptionInfo With {.OptionType = OptionType, .AssemblyPath = AssemblyPath, .Parameters = Parameters, .Icon = Icon, .UrlDocumentation = UrlDocumentation})
        End Function

        Public Function CreateMenuOption(Code As String, ParentId As Integer, Caption As String, Description As String, OptionType As String,
                                         AssemblyPath As String, Parameters As String, Icon As Byte(), UrlDocumentation As String,
                                         ProgramCode As String) As Integer
            ' This code-based overload has no UniqueName, so the entry gets an empty one.
            Return Insert(New CLS_MenuInfo With {.Code = Code, .ParentId = ParentId, .OptionName = Caption, .Description = Description, .ProgramCode = ProgramCode},
                          New CLS_MenuOptionInfo With {.OptionType = OptionType, .AssemblyPath = AssemblyPath, .Parameters = Parameters, .Icon = Icon, .UrlDocumentation = UrlDocumentation})
        End Function

        ''' <summary>An option that opens an element by its id (OptionType DASHBOARD, REPORT...).</summary>
        Public Function CreateMenuOption(ParentId As Integer, Caption As String, Description As String, OptionType As String,
                                         OptionId As Integer, Icon As Byte(), UrlDocumentation As String, ProgramCode As String,
                                         Optional UniqueName As String = "") As Integer
            ' Element options leave AssemblyPath and Parameters empty, which Insert stores as
            ' empty strings.
            Return Insert(New CLS_MenuInfo With {.ParentId = ParentId, .OptionName = Caption, .Description = Description, .ProgramCode = ProgramCode, .UniqueName = UniqueName},
                          New CLS_MenuOptionInfo With {.OptionType = OptionType, .OptionId = OptionId, .Icon = Icon, .UrlDocumentation = UrlDocumentation})
        End Function

        ''' <summary>What the option with this menu ID runs, or Nothing for a plain menu item.</summary>
        Public Function GetMenuOption(MenuId As Integer) As CLS_MenuOptionInfo
            ' Icon and documentation URL live on the menu row, hence the join. An option row whose
            ' menu row is missing gives Nothing, and with several option rows only the first is
            ' used.
            Dim rows = Db.Table(Cs, "SELECT f.Id, f.IDPADRE01, f.TIPOOPC01, f.ARCHIVO01, f.PARAM01, f.IDOPCION01, f.ProgramCode, m.ICONO00, m.URLDOC00 " &
                                    "FROM dbdbfile01 f INNER JOIN DBNIVMEN00 m ON m.ID = f.IDPADRE01 WHERE f.IDPADRE01 = @id", "@id", MenuId)
            If rows.Rows.Count = 0 Then Return Nothing
            Dim r = rows.Rows(0)
            Return New CLS_MenuOptionInfo With {.Id = Db.ToInt(r("Id")), .MenuId = Db.ToInt(r("IDPADRE01")), .OptionType = Db.ToStr(r("TIPOOPC01")),
                .AssemblyPath = Db.ToStr(r("ARCHIVO01")), .Parameters = Db.ToStr(r("PARAM01")), .OptionId = Db.ToInt(r("IDOPCION01")),
                .ProgramCode = Db.ToStr(r("ProgramCode")), .Icon = TryCast(If(IsDBNull(r("ICONO00")), Nothing, r("ICONO00")), Byte()),
                .UrlDocumentation = Db.ToStr(r("URLDOC00"))}
        End Function

        Private Function Insert(menu As CLS_MenuInfo, opt As CLS_MenuOptionInfo) As Integer
            ' Whether option data is given decides TIPO00 and whether a dbdbfile01 row is written.
            Dim isOption = opt IsNot Nothing
            If Not String.IsNullOrEmpty(menu.Code) Then
                ' Looks for an entry with the same code and program, with a Nothing program read
                ' as empty. MIN picks the lowest ID when several exist. No match gives NULL, then
                ' 0, which falls through to the insert.
                Dim existing = Db.ToInt(Db.Scalar(Cs, "SELECT MIN(ID) FROM DBNIVMEN00 WHERE CLAVES00 = @code AND PROGRAMCODE00 = @prog",
                                                  "@code", menu.Code, "@prog", If(menu.ProgramCode, String.Empty)))
                If existing > 0 Then
                    ' Only parent, caption and description are changed. UniqueName, TIPO00, icon
                    ' and documentation URL keep their stored values. A Nothing caption is written
                    ' as NULL here, while the insert writes an empty string.
                    Db.NonQuery(Cs, "UPDATE DBNIVMEN00 SET IDPADRE00 = @parent, OPCION00 = @cap, DESCRI00 = @des WHERE ID = @id",
                                "@parent", menu.ParentId, "@cap", menu.OptionName, "@des", If(menu.Description, String.Empty), "@id", existing)
                    If isOption Then
                        ' Only updates an existing option row. If the reused entry has no
                        ' dbdbfile01 row, nothing is written, and Tipo01 and ProgramCode stay as
                        ' stored.
                        Db.NonQuery(Cs, "UPDATE dbdbfile01 SET TIPOOPC01 = @type, ARCHIVO01 = @file, PARAM01 = @param, IDOPCION01 = @opt WHERE IDPADRE01 = @id",
                                    "@type", If(opt.OptionType, String.Empty), "@file", If(opt.AssemblyPath, String.Empty),
                                    "@param", If(opt.Parameters, String.Empty), "@opt", opt.OptionId, "@id", existing)
                    End If
                    Return existing
                End If
            End If

            ' The new ID is one above the highest stored ID, chosen here rather than by the
            ' database. Highest 41 gives 42; an empty table gives NULL, then 0, then 1.
            Dim id = Db.ToInt(Db.Scalar(Cs, "SELECT MAX(ID) FROM DBNIVMEN00")) + 1
            ' TIPO00 is 1 for an option and 0 for a menu item. The icon is NULL unless an option
            ' brings one, and the documentation URL is stored only for options.
            Db.NonQuery(Cs, "INSERT INTO DBNIVMEN00 (ID, IDPADRE00, CLAVES00, OPCION00, DESCRI00, PROGRAMCODE00, UNIQUENAME00, TIPO00, ICONO00, URLDOC00) " &
                            "VALUES (@id, @parent, @code, @cap, @des, @prog, @uniq, @tipo, @icon, @url)",
                        "@id", id, "@parent", menu.ParentId, "@code", If(menu.Code, String.Empty), "@cap", If(menu.OptionName, String.Empty),
                        "@des", If(menu.Description, String.Empty), "@prog", If(menu.ProgramCode, String.Empty), "@uniq", If(menu.UniqueName, String.Empty),
                        "@tipo", If(isOption, 1, 0), "@icon", If(isOption AndAlso opt.Icon IsNot Nothing, CObj(opt.Icon), CObj(DBNull.Value)),
                        "@url", If(isOption, If(opt.UrlDocumentation, String.Empty), String.Empty))
            If isOption Then
                ' Compared after trimming and upper-casing, so " dll " counts as an assembly and
                ' gets Tipo01 1. "REPORT", or a Nothing type, gets 2.
                Dim assemblyOption = {"DLL", "EXE"}.Contains(If(opt.OptionType, String.Empty).Trim().ToUpperInvariant())
                ' The option row points at the new menu row through IDPADRE01 and takes its
                ' ProgramCode from the menu data, not from the option data.
                Db.NonQuery(Cs, "INSERT INTO dbdbfile01 (IDPADRE01, Tipo01, TIPOOPC01, ARCHIVO01, PARAM01, IDOPCION01, ProgramCode) " &
                                "VALUES (@id, @tipo, @type, @file, @param, @opt, @prog)",
                            "@id", id, "@tipo", If(assemblyOption, 1, 2), "@type", If(opt.OptionType, String.Empty), "@file", If(opt.AssemblyPath, String.Empty),
                            "@param", If(opt.Parameters, String.Empty), "@opt", opt.OptionId, "@prog", If(menu.ProgramCode, String.Empty))
            End If
            ' The ID of the new entry, also for options.
            Return id
        End Function

        Private Function ReadAll() As List(Of CLS_MenuInfo)
            Dim result As New List(Of CLS_MenuInfo)
            ' Rows with ID 0 or below are left out, and ORDER BY ID gives FindBy its ID order.
            For Each r As DataRow In Db.Table(Cs, "SELECT ID, IDPADRE00, CLAVES00, OPCION00, DESCRI00, PROGRAMCODE00, UNIQUENAME00, TIPO00 FROM DBNIVMEN00 WHERE ID > 0 ORDER BY ID").Rows
                result.Add(New CLS_MenuInfo With {.Id = Db.ToInt(r("ID")), .ParentId = Db.ToInt(r("IDPADRE00")), .Code = Db.ToStr(r("CLAVES00")),
                    .OptionName = Db.ToStr(r("OPCION00")), .Description = Db.ToStr(r("DESCRI00")), .ProgramCode = Db.ToStr(r("PROGRAMCODE00")),
                    .UniqueName = Db.ToStr(r("UNIQUENAME00")), .MenuType = Db.ToInt(r("TIPO00"))})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Adds the entry, then all its descendants depth-first. Children are visited in ID order
        ''' because the list from ReadAll is sorted.
        ''' </summary>
        Private Shared Sub AddWithChildren(entry As CLS_MenuInfo, all As List(Of CLS_MenuInfo), result As List(Of CLS_MenuInfo))
            ' This check makes each entry appear once. It also stops the recursion if parents form
            ' a loop, for example an entry that is its own parent.
            If result.Any(Function(x) x.Id = entry.Id) Then Return
            result.Add(entry)
            For Each child In all.Where(Function(x) x.ParentId = entry.Id)
                AddWithChildren(child, all, result)
            Next
        End Sub

        Private Shared Function Same(wanted As String, actual As String) As Boolean
            ' A Nothing or empty criterion matches anything. Otherwise the comparison is ordinal
            ' and case-sensitive, so "Menu" does not match "menu".
            Return String.IsNullOrEmpty(wanted) OrElse String.Equals(wanted, actual)
        End Function

    End Class

    ''' <summary>
    ''' The ribbon built over the menu: pages (ItemType 0), groups (1) and items (2, each pointing
    ''' at a menu option), kept in dbRibbonConfiguration (Id, ParentId, ItemType, [Description],
    ''' ProgramCode, MenuOptionId, [Order]).
    ''' </summary>
    Public Class CLS_RibbonConfiguration

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        Private ReadOnly Property Cs As String
            Get
                ' Same fallback to the Estuder catalog as in CLS_MENU.
                Return Db.EstuderCs(ConnectionString)
            End Get
        End Property

        ''' <summary>Every ribbon element; the caption comes as Description and as Descripcion.</summary>
        Public Function GetSimpleTable() As DataTable
            ' Sorting by ParentId, then Order, then Id keeps siblings together in display order.
            ' The caption is selected twice so readers using either column name find it.
            Return Db.Table(Cs, "SELECT Id, ParentId, ItemType, [Description], [Description] AS Descripcion, ProgramCode, MenuOptionId, [Order] " &
                                "FROM dbRibbonConfiguration ORDER BY ParentId, [Order], Id")
        End Function

        ''' <summary>The menu options (menu ID first, caption second, the caption as Opcion and as Name).</summary>
        Public Function GetOptionMenu() As DataTable
            ' Only rows with TIPO00 1 are returned, that is, options that run something; menu
            ' items are left out.
            Return Db.Table(Cs, "SELECT ID AS Id, OPCION00 AS Opcion, OPCION00 AS Name FROM DBNIVMEN00 WHERE TIPO00 = 1 ORDER BY ID")
        End Function

        ''' <summary>A page or a group; returns its Id.</summary>
        Public Function InsertParent(Info As CLS_RibbonConfigurationInfo) As Integer
            ' Both insert methods end in the same Insert. Whether the element is a page, group or
            ' item depends only on Info.ItemType, and neither checks it.
            Return Insert(Info)
        End Function

        ''' <summary>An item pointing at a menu option; returns its Id.</summary>
        Public Function InsertChild(Info As CLS_RibbonConfigurationInfo) As Integer
            Return Insert(Info)
        End Function

        Private Function Insert(info As CLS_RibbonConfigurationInfo) As Integer
            ' Same rule as the menu: highest Id plus one, or 1 for an empty table.
            Dim id = Db.ToInt(Db.Scalar(Cs, "SELECT MAX(Id) FROM dbRibbonConfiguration")) + 1
            ' A Nothing caption or program code is stored as an empty string. ParentId, ItemType,
            ' MenuOptionId and Order are stored as given.
            Db.NonQuery(Cs, "INSERT INTO dbRibbonConfiguration (Id, ParentId, ItemType, [Description], ProgramCode, MenuOptionId, [Order]) " &
                            "VALUES (@id, @parent, @type, @des, @prog, @opt, @ord)",
                        "@id", id, "@parent", info.ParentId, "@type", info.ItemType, "@des", If(info.Descripcion, String.Empty),
                        "@prog", If(info.ProgramCode, String.Empty), "@opt", info.MenuOptionId, "@ord", info.Order)
            ' Writes the new Id back into the argument, so the caller can use Info.Id as the
            ' ParentId of the next child.
            info.Id = id
            Return id
        End Function

    End Class

End Namespace
