' Installs and maintains this assembly's database setup inside an eBook assembly-structure
' framework. ExecuteAssemblyBookStructure opens transactional connections and publishes them on
' SqlHelper.CHKConnections. It then runs the base structure step and a fixed sequence of
' business-layer setup calls, and builds the menu and ribbon entries before committing. The menu
' and ribbon helpers look first: each searches an already-loaded list or DataTable by caption and
' inserts only when no id above zero is found. RibbonFixProgramCode and MenuFix rewrite existing
' rows with SQL text taken from StringTable, and every failure surfaces as a new Exception
' carrying only the original message.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.PROCNASA.Clases

Namespace BusinessLayer
Public Class CLS_Cancelacion_CHK
	Inherits CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Declarations"
	Public ApplicationPath As String = String.Empty
#End Region

#Region "AssemblyStructure"

	''' <summary>
	''' Returns the base class result once every setup step and the commit have succeeded, or 0 when
	''' no connection was opened; any exception triggers a rollback attempt and is rethrown.
	''' </summary>
	Public Overrides Function ExecuteAssemblyBookStructure() As Integer
		Dim dbTrans As CLS_CHKConnections = Nothing
		Try
			dbTrans = New CLS_CHKConnections
			dbTrans.StartConnectionsAndTransactions()
			' Reads every public property of the connections object by reflection; if all of them
			' are Nothing, no connection exists, so setup is skipped and neither commit nor
			' rollback is called.
			If CType(dbTrans, Object).GetType.GetProperties().All(Function(e) e.GetValue(dbTrans) Is Nothing) Then
				Return 0
			End If
			' Set before the base call and all BAL calls below so they run after the shared
			' connections are in place; the catch block also tests this shared property before
			' rolling back.
			PROCNASA.DataAccess.SqlHelper.CHKConnections = dbTrans
			' The base structure step runs first, but its result is only returned after the commit
			' below succeeds.
			Dim result = MyBase.ExecuteAssemblyBookStructure()

			Dim certificadoBAL = New CLS_CertificadoBAL
			' Existing certificate books get a field check and missing ones are created;
			' AlterTableCertificateTable runs in both cases, so it always sees an existing book.
			If certificadoBAL.CheckIfBookExists() Then
				certificadoBAL.CheckFields()
			Else
				certificadoBAL.CreateBook()
			End If
			certificadoBAL.AlterTableCertificateTable()

			Call (New CLS_GeneralConfigBAL).VerifyGuardataSetup()
			CLS_ConfiguracionPacBAL.DefaultValue()

			Dim tipoComprobanteBAL = New CLS_TipoComprobanteBAL
			tipoComprobanteBAL.AlterTableFieldReport()
			tipoComprobanteBAL.VerifyDefaultCFDTypes()

			'Se realiza la configuración inicial de las series y folios para CFD, CBB y MD
			Call (New CLS_FoliosControlBAL).SetFoliosControl()

			' Setup continues with cancellation series, the mail template, a stored procedure and
			' then the pending-cancellations report, which is fetched or created after the
			' procedure exists.
			Call CLS_CancelacionCFDI.VerifySeriesCancelacionRecibidas()

			CLS_CancelacionCFDI.VerifyMailTemplate()
			Call (New CLS_FacturasCancelacion_BAL).CreateStoredProcedureCancelacionesPendientes()

			CLS_FacturasCancelacion_BAL.GetOrCreateReportCancelacionesPendientes()

			' Menu and ribbon entries are written inside the same transaction, so a failure in
			' either rolls back all the setup above.
			VerifyMenu()
			VerifyRibbon()
			dbTrans.CloseWithCommit()
			Return result
		Catch ex As Exception
			If SqlHelper.CHKConnections IsNot Nothing AndAlso dbTrans IsNot Nothing Then
				dbTrans.CloseWithRollBack()
			End If
			' Only the message is kept: the original exception type, inner exception and stack
			' trace are not passed on.
			Throw New Exception(ex.Message)
		End Try
	End Function

	Public Overrides Function GetAssemblyDescription() As String
		Return "Maneja la cancelación de facturas."
	End Function

	Public Overrides Function GetAssemblyIcon() As Drawing.Image
		Return Nothing
	End Function

	Public Overrides Function GetAssemblyName() As String
		Return "CancelaNET"
	End Function

	Public Overrides Function GetAssemblyUrl() As String
		Return String.Empty
	End Function

	''' <summary>
	''' Builds the list of book structures, each keyed by the assembly name except the
	''' operation-type book, then runs a resource SQL script before returning the list.
	''' </summary>
	Public Overrides Function GetDefaultBookStruct() As List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
		Try
			Dim booksList = New List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
			Dim generalBAL = New CLS_GeneralConfigBAL
			booksList.Add(generalBAL.GetBookStructure(GetAssemblyName))
			booksList.Add(CLS_ConfiguracionPacBAL.GetBookStructure(GetAssemblyName))
			Dim certificadoBAL = New CLS_CertificadoBAL
			booksList.Add(certificadoBAL.GetCertificateBookStructure(GetAssemblyName))
			Dim serieBAL = New CLS_SerieBAL
			booksList.Add(serieBAL.GetSeriesBookStructure(GetAssemblyName))
			Dim foliosCtrlBAL = New CLS_FoliosControlBAL
			booksList.Add(foliosCtrlBAL.GetBookStructure(GetAssemblyName))
			Dim facturasCancelacionBAL = New CLS_FacturasCancelacion_BAL
			booksList.Add(facturasCancelacionBAL.GetBookStructure(GetAssemblyName))
			Dim tipoComprobanteBAL = New CLS_TipoComprobanteBAL
			booksList.Add(tipoComprobanteBAL.GetTipoOperacionBookStructure())
			Dim clasUsuarioBal = New CLS_ClasificacionUsuario_BAL
			booksList.Add(clasUsuarioBal.GetBookStructure(GetAssemblyName))
			Dim webServConfigBAL = New CLS_WebServiceConfig_BAL
			booksList.Add(webServConfigBAL.GetBookStructure(GetAssemblyName))
			Dim comprobantesACancBAL = New CLS_ComprobantesACancelar_BAL
			booksList.Add(comprobantesACancBAL.GetBookStructure(GetAssemblyName))
			Dim companyBAL = New CLS_CompaniaBAL
			booksList.Add(companyBAL.GetCompanyInfoBookStructure(GetAssemblyName))

			' Runs a script from resources against the system connection each time the list is
			' built; if it fails, the list is not returned and the exception is rewrapped.
			SqlHelper.ExecuteNonQuery(ResourceText.GetResourceString(), CONFIG.SystemConnectionString)

			Return booksList
		Catch ex As Exception
			Throw New Exception(ex.Message)
		End Try
	End Function
#End Region

	''' <summary>
	''' Builds a three-level menu (assembly root, process/report groups, options), then applies
	''' MenuFix to the assembly's rows.
	''' </summary>
	Public Sub VerifyMenu()
		Try
			Dim menuInfo = New CLS_MenuInfo
			menuInfo.OptionName = GetAssemblyName()
			menuInfo.ParentId = 0
			Dim menuBAL = New CLS_MENU
			' Every create call below checks captions against this one list, which is never
			' reloaded, so items inserted during this run are not found by later lookups.
			Dim menus = menuBAL.FindBy(menuInfo)
			Dim reportBLL = New CLS_ReportBAL
			Dim bookBAL = New CLS_Book
			' The root item has parent 0 and uses the assembly name as both caption and program
			' code; its id becomes the parent of each second-level group.
			Dim firstLevelId = CreateMenuItem(menuBAL, menus, 0, GetAssemblyName, String.Empty, GetAssemblyName)
			Dim secondLevelId As Integer
			'Proceso de cancelaciones
			Dim secondLevelProcess = CreateMenuItem(menuBAL, menus, firstLevelId, "Proceso de Cancelaciones", String.Empty, GetAssemblyName)

			Dim thirdLevelId = CreateMenuItem(menuBAL, menus, secondLevelProcess, "Cancelación de CFDI", String.Empty, GetAssemblyName)
			' Uses the overload that takes option type, assembly path and parameters; the icon is
			' passed as Nothing in every option call.
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Facturas de Venta", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033853), StringTable.Lookup(-115033746), Nothing, String.Empty, GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Comprobantes Recibidos", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115033773), Nothing, StringTable.Lookup(-115046752), GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Recibos de Nómina", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115046878), Nothing, StringTable.Lookup(-115046897), GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Proveedor de Timbres", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115046515), Nothing, String.Empty, GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Servicios gratuitos", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115046407), Nothing, String.Empty, GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Comprobantes cancelados", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115046615), Nothing, String.Empty, GetAssemblyName)

			secondLevelId = CreateMenuItem(menuBAL, menus, firstLevelId, "Reportes", String.Empty, GetAssemblyName)
			thirdLevelId = CreateMenuItem(menuBAL, menus, secondLevelId, "CFD o CBB", String.Empty, GetAssemblyName)
			'Opciones
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Cancelados por Rango de fechas", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033853), StringTable.Lookup(-115046534), Nothing, String.Empty, GetAssemblyName)
			CreateMenuOption(menuBAL, menus, thirdLevelId, "Proceso de Cancelación", String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033853), StringTable.Lookup(-115047263), Nothing, String.Empty, GetAssemblyName)
			'Bitacora de envio de correos
			thirdLevelId = CreateMenuItem(menuBAL, menus, firstLevelId, StringTable.Lookup(-115047286), String.Empty, GetAssemblyName)
			' Goes straight to CLS_MENU.CreateMenuOption, so no lookup in the menus list precedes
			' this insert.
			menuBAL.CreateMenuOption(thirdLevelId, StringTable.Lookup(-115047269), String.Empty, StringTable.Lookup(-115033843), StringTable.Lookup(-115033784), StringTable.Lookup(-115047170), Nothing, String.Empty, GetAssemblyName)
			MenuFix()
		Catch ex As Exception
			Throw New Exception($"No se pudo crear el elemento del menú. Exception: {ex.Message}")
		End Try
	End Sub

	''' <summary>
	''' Loads the ribbon table once and first re-tags the page's existing rows with this program
	''' code. This lets the lookups below, which filter on ProgramCode, find them. It then ensures a
	''' page (ItemType 0), a group under it (ItemType 1) and the two option buttons (ItemType 2).
	''' </summary>
	Public Sub VerifyRibbon()
		Try
			Dim ribbonBal = New CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
			Dim dtRibbonCongiguration = ribbonBal.GetSimpleTable()
			RibbonFixProgramCode("Más Opciones", dtRibbonCongiguration)

			Dim parentId = VerifyRibbonParent("Más Opciones", ribbonBal, dtRibbonCongiguration)
			Dim ribbonMenuId = VerifyRibbonParent("CBB", parentId, ribbonBal, dtRibbonCongiguration)

			Dim listaCBB = New List(Of String)
			listaCBB.Add("Cancelados por Rango de fechas")
			listaCBB.Add("Proceso de Cancelación")

			VerifyRibbonChild(listaCBB, ribbonMenuId, ribbonBal, dtRibbonCongiguration)

		Catch ex As Exception
			Throw New Exception($"Error al Verificar la configuración del RIBBON. Exception: {ex.Message}")
		End Try
	End Sub

	''' <summary>
	''' Returns the existing id when an item with the same caption is already in Menus, otherwise
	''' the id returned by CLS_MENU for the new item.
	''' </summary>
	Public Function CreateMenuItem(MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, Menus As List(Of CLS_MenuInfo), MenuConfig As CLS_MenuInfo, OptionConfig As CLS_MenuOptionInfo) As Integer
		Dim menuOptionId As Integer = MenuFindOptionId(MenuConfig.OptionName, Menus)
		If menuOptionId > 0 Then
			Return menuOptionId
		End If
		Return MenuBAL.CreateMenuItem(MenuConfig, OptionConfig)
	End Function

	Public Function CreateMenuItem(MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, Menus As List(Of CLS_MenuInfo), ParentId As Integer, Caption As String, Description As String, ProgramCode As String) As Integer
		Dim menuOptionId As Integer = MenuFindOptionId(Caption, Menus)
		If menuOptionId > 0 Then
			Return menuOptionId
		End If
		Return MenuBAL.CreateMenuItem(ParentId, Caption, Description, ProgramCode)
	End Function

	Public Function CreateMenuOption(MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, Menus As List(Of CLS_MenuInfo), ParentId As Integer, Caption As String, Description As String, OptionType As String, OptionId As Integer, Icon() As Byte, UrlDocumentation As String, ProgramCode As String) As Integer
		Dim menuOptionId As Integer = MenuFindOptionId(Caption, Menus)
		If menuOptionId > 0 Then
			Return menuOptionId
		End If
		Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, OptionId, Icon, UrlDocumentation, ProgramCode)
	End Function

	Public Function CreateMenuOption(MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, Menus As List(Of CLS_MenuInfo), ParentId As Integer, Caption As String, Description As String, OptionType As String, AssemblyPath As String, Parameters As String, Icon() As Byte, UrlDocumentacion As String, ProgramCode As String) As Integer
		Dim menuOptionId As Integer = MenuFindOptionId(Caption, Menus)
		If menuOptionId > 0 Then
			Return menuOptionId
		End If
		Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Icon, UrlDocumentacion, ProgramCode)
	End Function

	''' <summary>
	''' Exact, case-sensitive match on OptionName, taking the first hit; returns 0 when Menus is
	''' Nothing or no item matches, which callers treat as "not found".
	''' </summary>
	Public Function MenuFindOptionId(OptionName As String, Menus As List(Of CLS_MenuInfo)) As Integer
		If Menus IsNot Nothing Then
			Dim currentMenu = Menus.Find(Function(m) m.OptionName = OptionName)
			If currentMenu IsNot Nothing Then
				Return currentMenu.Id
			End If
		End If
		Return 0
	End Function

	''' <summary>
	''' Top-level ribbon page: parent 0 and ItemType 0.
	''' </summary>
	Private Function VerifyRibbonParent(Caption As String, BAL As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, dtRibbonCongiguration As DataTable) As Integer
		Dim RibbonInfo As New CLS_RibbonConfigurationInfo()
		RibbonInfo.Descripcion = Caption
		RibbonInfo.ParentId = 0
		RibbonInfo.Order = 0
		RibbonInfo.ItemType = 0
		RibbonInfo.ProgramCode = GetAssemblyName()
		' The lookup ignores ParentId and Order, so any row with the same program code, caption
		' and type counts as existing.
		Dim ItemId As Integer = RibbonFindElementId(dtRibbonCongiguration, RibbonInfo)
		If ItemId > 0 Then
			Return ItemId
		End If
		Return BAL.InsertParent(RibbonInfo)
	End Function

	''' <summary>
	''' Second-level ribbon group: ItemType 1 under the given parent id.
	''' </summary>
	Private Function VerifyRibbonParent(Caption As String, ParentId As Integer, BAL As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, dtRibbonCongiguration As DataTable) As Integer
		Dim RibbonInfo As New CLS_RibbonConfigurationInfo()
		RibbonInfo.Descripcion = Caption
		RibbonInfo.ParentId = ParentId
		RibbonInfo.Order = 0
		RibbonInfo.ItemType = 1
		RibbonInfo.ProgramCode = GetAssemblyName()

		Dim ItemId As Integer = RibbonFindElementId(dtRibbonCongiguration, RibbonInfo)
		If ItemId > 0 Then
			Return ItemId
		End If
		Return BAL.InsertParent(RibbonInfo)
	End Function

	''' <summary>
	''' Each caption must match a Name in the option-menu table; if none does, GetValue(0) on the
	''' empty result throws and VerifyRibbon rewraps the error.
	''' </summary>
	Private Sub VerifyRibbonChild(Items As List(Of String), ParentId As Integer, ribBal As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, dtRibbonCongiguration As DataTable)
		Dim RibbonInfo As CLS_RibbonConfigurationInfo
		Dim dtOtionMenu = ribBal.GetOptionMenu()
		For Each Caption In Items
			Dim OptionMenuRow As DataRow = dtOtionMenu.Select($"Name = '{Caption}'").GetValue(0)
			' Columns are read by position: column 0 supplies the menu option id and column 1 the
			' description stored on the ribbon item.
			Dim OptionMenuId As Integer = OptionMenuRow(0)
			Dim OptionName As String = OptionMenuRow(1)
			RibbonInfo = New CLS_RibbonConfigurationInfo
			RibbonInfo.MenuOptionId = OptionMenuId
			RibbonInfo.Descripcion = OptionName
			RibbonInfo.ItemType = 2
			RibbonInfo.Order = 0
			RibbonInfo.ParentId = ParentId
			RibbonInfo.ProgramCode = GetAssemblyName()
			Dim ItemId As Integer = RibbonFindElementId(dtRibbonCongiguration, RibbonInfo)
			' Inserts only when no matching row exists; the in-memory table is not updated, so a
			' repeated caption in Items would be inserted twice.
			If ItemId <= 0 Then
				ribBal.InsertChild(RibbonInfo)
			End If
		Next
	End Sub

	''' <summary>
	''' Returns the Id of the first row matching program code, description and item type, or 0 when
	''' the table is Nothing, empty or has no match.
	''' </summary>
	Public Function RibbonFindElementId(dtRibbonConfig As DataTable, RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer
		If dtRibbonConfig IsNot Nothing Then
			If dtRibbonConfig.Rows.Count > 0 Then
				Dim order = dtRibbonConfig.Select($"ProgramCode = '{RibbonConfigurationInfo.ProgramCode}' AND Descripcion = '{RibbonConfigurationInfo.Descripcion}' AND ItemType = {RibbonConfigurationInfo.ItemType}")
				If order IsNot Nothing AndAlso order.Length > 0 Then
					Return CInt(order(0)("Id"))
				End If
			End If
		End If
		Return 0
	End Function

	''' <summary>
	''' Collects the page row, its children and grandchildren, then sets their program code to the
	''' assembly name in memory and in the database. Returns the number of rows ExecuteNonQuery
	''' reports, or 0 when the page is absent or the final filter matches nothing.
	''' </summary>
	Public Function RibbonFixProgramCode(PageName As String, ByRef dtRibbonConfig As DataTable) As Integer
		Try
			Dim ListId As String
			Dim CaptionItem As DataRow()
			Dim idPagina = 0
			' Matches on description only; the first row with that caption is treated as the page,
			' whatever its program code.
			CaptionItem = dtRibbonConfig.Select($"Descripcion = '{PageName}'")
			If CaptionItem IsNot Nothing AndAlso CaptionItem.Length > 0 Then
				idPagina = CaptionItem(0)("Id")
				ListId = String.Empty
				' Direct children of the page, joined as a comma list; e.g. page Id 5 with
				' children 7 and 8 gives "7, 8".
				CaptionItem = dtRibbonConfig.Select($"ParentId = {idPagina}")
				If CaptionItem IsNot Nothing AndAlso CaptionItem.Length > 0 Then
					For index = 0 To CaptionItem.Length - 1
						Dim item = CaptionItem(index)
						If String.IsNullOrEmpty(ListId) Then
							ListId &= item("Id").ToString()
						Else
							ListId &= $", {item("Id").ToString()}"
						End If
					Next
				End If
				If Not String.IsNullOrEmpty(ListId) Then
					' Grandchildren are appended to the same list; continuing the example, a row
					' 12 under 7 gives "7, 8, 12".
					CaptionItem = dtRibbonConfig.Select($"ParentId IN ({ListId})")
					If CaptionItem IsNot Nothing AndAlso CaptionItem.Length > 0 Then
						For index = 0 To CaptionItem.Length - 1
							Dim item = CaptionItem(index)
							If String.IsNullOrEmpty(ListId) Then
								ListId &= item("Id").ToString()
							Else
								ListId &= $", {item("Id").ToString()}"
							End If
						Next
					End If
				End If
				' The page itself is added last, giving "7, 8, 12, 5" in the example, or just "5"
				' when it has no children.
				If String.IsNullOrEmpty(ListId) Then
					ListId &= idPagina
				Else
					ListId &= $", {idPagina}"
				End If
				If Not String.IsNullOrEmpty(ListId) Then
					CaptionItem = dtRibbonConfig.Select(String.Format(StringTable.Lookup(-115047129), ListId))
					If CaptionItem IsNot Nothing AndAlso CaptionItem.Length > 0 Then
						For index = 0 To CaptionItem.Length - 1
							' Updates the cached DataTable too, so the later RibbonFindElementId
							' calls match on the new program code without reloading.
							CaptionItem(index)(StringTable.Lookup(-115047115)) = "CancelaNET"
						Next
						Return SqlHelper.ExecuteNonQuery(String.Format(StringTable.Lookup(-115047165), "CancelaNET", ListId), CONFIG.EstuderConnectionString)
					End If
				End If
			End If
			Return 0
		Catch ex As Exception
			Throw New Exception($"Error al Ajustar el nombre del ProgramCode del menú RIBBON. Exception: {ex.Message}")
		End Try
	End Function

	''' <summary>
	''' Loads menu rows and, for each row whose ProgramCode is the assembly name, asks
	''' CambiarOpcionDeMenu for a replacement. Rows with a replacement each add one formatted
	''' statement to a single batch run once on the Estuder connection. Returns the affected-row
	''' count narrowed to Short, or 0 when there is nothing to change.
	''' </summary>
	Public Function MenuFix() As Short
		Try
			Dim dt As DataTable = SqlHelper.ExecuteDatatable(StringTable.Lookup(-115047754), CONFIG.EstuderConnectionString)
			If dt Is Nothing OrElse dt.Rows.Count = 0 Then
				Return 0
			End If
			Dim DescriptionReplace As String
			Dim sSql As New StringBuilder
			Dim ListaFilas As DataRow() = dt.Select($"ProgramCode = '{"CancelaNET"}'")
			If ListaFilas IsNot Nothing AndAlso ListaFilas.Length > 0 Then
				For index = 0 To ListaFilas.Length - 1
					DescriptionReplace = CambiarOpcionDeMenu(ListaFilas(index)(StringTable.Lookup(-115047729)).ToString())
					If Not String.IsNullOrEmpty(DescriptionReplace) Then
						Call sSql.AppendFormat(StringTable.Lookup(-115047743), DescriptionReplace, ListaFilas(index)("Id"), StringTable.Lookup(-115047915), StringTable.Lookup(-115033853))
					End If
				Next
				' Skips the database call entirely when no row needed a replacement.
				If Not String.IsNullOrEmpty(sSql.ToString()) Then
					Return SqlHelper.ExecuteNonQuery(sSql.ToString(), CONFIG.EstuderConnectionString)
				End If
			End If
			Return 0
		Catch ex As Exception
			Throw New Exception(String.Format(StringTable.Lookup(-115047828), ex.Message))
		End Try
	End Function

	''' <summary>
	''' Maps each known current name to its replacement; any other name returns an empty string,
	''' which MenuFix takes to mean "leave this row unchanged".
	''' </summary>
	Private Function CambiarOpcionDeMenu(name As String) As String
		Select Case name
			Case StringTable.Lookup(-115047859)
				Return StringTable.Lookup(-115033773)
			Case StringTable.Lookup(-115047847)
				Return StringTable.Lookup(-115046515)
			Case StringTable.Lookup(-115047516)
				Return StringTable.Lookup(-115046615)
			Case StringTable.Lookup(-115047503)
				Return StringTable.Lookup(-115046878)
			Case Else
				Return String.Empty
		End Select
	End Function

End Class
End Namespace
