Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace DataLayer

    ''' <summary>
    ''' Builds the structure of a Facturak book from field specs "Name:TYPE[:Length][:D]" (D puts the
    ''' field in the detail section).
    ''' </summary>
    Friend Module BookTemplates

        ''' <summary>
        ''' Each spec needs at least a name and a type; a length part that is not a number makes
        ''' CInt throw.
        ''' </summary>
        Public Function Build(assemblyName As String, bookName As String, description As String, version As String, ParamArray fields As String()) As CLS_BookStructure
            Dim template As New CLS_Template With {.Description = bookName, .Version = version}
            Dim y As Integer = 5
            For Each spec As String In fields
                Dim parts As String() = spec.Split(":"c)
                ' For example, "UUID:CLAVE:40" gives a field UUID of type CLAVE and length 40 in
                ' section E; only a fourth part equal to "D" puts a field in the detail section.
                Dim field As New CLS_Template_Fields With {.FieldName = parts(0), .Description = parts(0), .FieldType = parts(1),
                    .SectionType = If(parts.Length > 3 AndAlso parts(3) = "D", "D"c, "E"c), .Coord_X = 5, .Coord_Y = y, .Width = 112, .TabIndex = template.Fields.Count}
                ' An empty length part, as in "Name:TYPE::D", leaves Length unset.
                If parts.Length > 2 AndAlso parts(2) <> "" Then field.Length = CInt(parts(2))
                template.Fields.Add(field)
                ' Fields are stacked in a single column at X 5 and Y 5, 26, 47 and so on, with
                ' TabIndex 0, 1, 2 in spec order.
                y += 21
            Next
            Dim info As New CLS_BookInfo With {.Name = bookName, .Description = description, .Status = CLS_BookInfo.eStatus.Activo}
            Return New CLS_BookStructure(assemblyName, info, String.Format("Book {0}", bookName), template)
        End Function

    End Module

End Namespace
