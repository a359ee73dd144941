Namespace eBOOK.DataLayer.ModEnums

    ''' <summary>
    ''' How a CLS_FieldValues value is stored. Spanish and English names of the same kind are
    ''' both in use by the callers and mean the same thing.
    ''' </summary>
    Public Enum FieldType
        Texto
        Memo
        Unico
        Numerico
        Numeric
        ftInt
        Decimales
        Fecha
        [Date]
        ftDate
        YesNo
    End Enum

End Namespace
