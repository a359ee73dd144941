Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects

Namespace BusinessLayer

    ''' <summary>Values a program keeps per project (book iProjectVariables), keyed by program, section and variable.</summary>
    Public Class CLS_ProjectVariableBAL

        Public Const BookName As String = "iProjectVariables"

        ''' <summary>
        ''' Defaults to the system connection string; every lookup and write in this class uses this
        ''' value.
        ''' </summary>
        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Four header fields: three 100-character texts that together form the lookup key, and
            ' one date that holds the value.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Variables del proyecto", "1.0.0.0",
                                                 "ProgramName:TEXTO:100", "SectionName:TEXTO:100", "VariableName:TEXTO:100", "FechaValue:FECHA")
        End Function

        Public Function GetProjectVariable(ProgramName As String, SectionName As String, VariableName As String) As CLS_ProjectVariableInfo
            ' Resolves the book's physical header table name, which is then spliced in brackets
            ' into the SQL text.
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' An empty name means the book's table is not known, and that reads the same as a
            ' missing variable.
            If String.IsNullOrEmpty(table) Then Return Nothing
            ' NUM_DOC > 0 keeps only real documents; the three names are sent as parameters.
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format(
                "SELECT * FROM [{0}] WHERE NUM_DOC > 0 AND ProgramName = @Program AND SectionName = @Section AND VariableName = @Variable", table),
                "@Program", ProgramName, "@Section", SectionName, "@Variable", VariableName)
            If dt.Rows.Count = 0 Then Return Nothing
            ' If the key is duplicated, the first row returned wins.
            Dim row As DataRow = dt.Rows(0)
            ' Only NUM_DOC and FechaValue come from the row; the three names are echoed from the
            ' arguments, and a null date becomes Date.MinValue.
            Return New CLS_ProjectVariableInfo With {.Id = CInt(row("NUM_DOC")), .ProgramName = ProgramName, .SectionName = SectionName,
                                                     .VariableName = VariableName, .FechaValue = If(IsDBNull(row("FechaValue")), Date.MinValue, CDate(row("FechaValue")))}
        End Function

        ''' <summary>Inserts (Id 0) or updates the variable; returns its Id.</summary>
        Public Function Save(Info As CLS_ProjectVariableInfo) As Integer
            ' CreateBook runs with this book's structure before each insert or update; the
            ' assembly name is passed empty.
            Call New CLS_Book With {.ConnectionString = ConnectionString}.CreateBook(GetBookStructure(String.Empty))
            Dim values As New List(Of CLS_FieldValues) From {New CLS_FieldValues("ProgramName", Info.ProgramName), New CLS_FieldValues("SectionName", Info.SectionName),
                New CLS_FieldValues("VariableName", Info.VariableName), New CLS_FieldValues("FechaValue", Info.FechaValue, FieldType.ftDate)}
            If Info.Id <= 0 Then
                ' An Id of 0 or below inserts. The new Id is stored back on Info, so a second Save
                ' of the same object updates instead.
                Info.Id = Functions.InsertinBook(BookName, values, Nothing, ConnectionString)
            Else
                Functions.UpdateinBook(BookName, values, Nothing, Info.Id, ConnectionString)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
