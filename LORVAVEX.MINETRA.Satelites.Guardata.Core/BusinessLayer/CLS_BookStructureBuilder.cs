using System;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
{
    /// <summary>
    /// Builds the eBook structure (book, template and header fields) that the table check (CHK)
    /// creates or updates. The header table is named after the book.
    /// </summary>
    public static class CLS_BookStructureBuilder
    {
        /// <summary>
        /// Each field is "Name|TYPE|Length" (TYPE an eBook field type: TEXTO, NUMERO, FECHA, MEMO,
        /// SINO); fields are laid out one under the other.
        /// </summary>
        public static CLS_BookStructure Build(string AssemblyName, string BookName, string Description, string Version, params string[] Fields)
        {
            CLS_BookInfo book = new CLS_BookInfo();
            book.ActualFolio = 1;
            book.InitialFolio = 1;
            book.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario != null ? LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login : "";
            book.Name = BookName;
            book.Description = Description;
            book.HeaderTableName = BookName;
            book.Status = CLS_BookInfo.eStatus.abierto;

            LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection list = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection();
            int index = 0;
            foreach (string definition in Fields)
            {
                string[] part = definition.Split('|');
                CLS_Template_Fields field = new CLS_Template_Fields();
                field.Coord_X = 5;
                field.Coord_Y = 5 + index * 20;
                field.Description = part[0];
                field.Documentation = "";
                field.FieldName = part[0];
                field.FieldType = part[1];
                field.Length = part.Length > 2 ? Convert.ToInt32(part[2]) : 0;
                field.SectionType = 'E';
                field.TabIndex = index * 4;
                list.Add(field);
                index++;
            }

            CLS_Template template = new CLS_Template { Description = BookName, Version = Version, Fields = list };
            return new CLS_BookStructure(AssemblyName, book, Description, template);
        }
    }
}
