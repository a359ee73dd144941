Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace BusinessLayer

    ''' <summary>The SAT cancellation reasons of CFDI 4.0 (book MotivoCancelacionCFDIv4), through CLS_MotivoCancelacionDAL.</summary>
    Public Class CLS_MotivoCancelacionBAL

        ''' <summary>
        ''' This name both defines the book in GetBookStructure and identifies it to the data layer.
        ''' </summary>
        Public Const BookName As String = "MotivoCancelacionCFDIv4"
        Public Const TemplateVersion As String = "1.0.0.0"

        ''' <summary>
        ''' The template has two header fields: Clave, mandatory and limited to 2 characters so it
        ''' fits codes such as "01", and Descripcion, up to 200 characters.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo With {
                .Name = BookName, .Description = "Motivos de cancelación CFDI 4.0", .Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo}
            Dim template As New eBook.BusinessLayer.CLS_Template With {.Version = TemplateVersion, .Description = BookName}
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_MotivoCancelacionInfo.FieldName.Clave, .Description = "Clave", .FieldType = "TEXTO", .Length = 2, .isMandatory = True, .Coord_X = 5, .Coord_Y = 5, .Width = 60})
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_MotivoCancelacionInfo.FieldName.Descripcion, .Description = "Descripción", .FieldType = "TEXTO", .Length = 200, .TabIndex = 4, .Coord_X = 5, .Coord_Y = 26, .Width = 400})
            Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, $"Book {BookName}", template)
        End Function

        ''' <summary>Adds the four SAT reasons (01-04) the book lacks.</summary>
        Public Function InsertarRegistrosDefault() As Boolean
            ' The reasons come from Facturak's CFDI cancellation-reason catalog. VerifyData
            ' compares them with the book, and its Boolean is returned unchanged.
            Dim reasons As DataTable = New Facturak.Business.CLS_CFDIMotivoCancelacionBAL().GetData()
            Return New DataLayer.CLS_MotivoCancelacionDAL().VerifyData(reasons)
        End Function

    End Class

End Namespace
