Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace BusinessLayer

    ''' <summary>Web-service endpoints (book WebServiceConfig: Clave, URL, XMLNS), through CLS_WebServiceConfig_DAL.</summary>
    Public Class CLS_WebServiceConfig_BAL

        Public Const TemplateVersion As String = "1.0.0.0"

        Public Function GetBookStructure(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            ' The book name comes from the DAL constant, so the definition and the DAL stay on one
            ' book.
            Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo With {
                .Name = DataLayer.CLS_WebServiceConfig_DAL.BookName,
                .Description = "Configuración de servicios web",
                .Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo}
            Dim template As New eBook.BusinessLayer.CLS_Template With {.Version = TemplateVersion, .Description = bookInfo.Name}
            ' Clave is the only mandatory field and the key GetEntityObject looks endpoints up by.
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_WebServiceConfig_Info.FieldName.Clave, .Description = "Clave", .FieldType = "TEXTO", .Length = 100, .isMandatory = True, .Coord_X = 5, .Coord_Y = 5, .Width = 200})
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_WebServiceConfig_Info.FieldName.URL, .Description = "URL", .FieldType = "TEXTO", .Length = 500, .TabIndex = 4, .Coord_X = 5, .Coord_Y = 26, .Width = 400})
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_WebServiceConfig_Info.FieldName.XMLNS, .Description = "XMLNS", .FieldType = "TEXTO", .Length = 500, .TabIndex = 8, .Coord_X = 5, .Coord_Y = 47, .Width = 400})
            ' The title is "Book " followed by the DAL book name.
            Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, $"Book {bookInfo.Name}", template)
        End Function

        ''' <summary>The endpoint stored under this key; Nothing when there is none.</summary>
        Public Function GetEntityObject(Clave As String) As CLS_WebServiceConfig_Info
            ' A new DAL is created on each call; no state is kept between calls.
            Return New DataLayer.CLS_WebServiceConfig_DAL().GetEntityObject(Clave)
        End Function

        ''' <summary>Inserts a new endpoint (Id 0) or updates the stored one; returns its Id.</summary>
        Public Function Save(Info As CLS_WebServiceConfig_Info) As Integer
            Dim dal As New DataLayer.CLS_WebServiceConfig_DAL()
            ' Any Id above 0 updates, and the result is whatever Update returns; 0 or a negative
            ' Id inserts.
            If Info.Id > 0 Then Return dal.Update(Info)
            ' The new Id is written back into Info, so a second Save of the same object updates
            ' instead of inserting again.
            Info.Id = dal.Insert(Info)
            Return Info.Id
        End Function

    End Class

End Namespace
