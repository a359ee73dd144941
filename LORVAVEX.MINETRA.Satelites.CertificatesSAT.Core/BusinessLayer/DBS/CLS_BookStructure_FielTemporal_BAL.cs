/*
 * Describes the eBook book for temporary FIEL data. GetFieldCollectionStructure builds a new list
 * of seven header fields, and GetBookStructure wraps that list with book metadata and a version
 * string into a CLS_BookStructure. The constructor sets BookName to "Aud_FielTemporal", and
 * GetBookStructure reads it at call time as the book name, the header table name and the template
 * description. Changing BookName before that call therefore renames all three together.
 */
using System;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.DBS
{
    public class CLS_BookStructure_FielTemporal_BAL
    {
        public string BookName { get; set; }

        public string ConnectionString { get; set; }

        /// <summary>
        /// Private instance value that GetBookStructure copies into the template Version.
        /// </summary>
        private string TemplateVersion = "4.4.0.7";

        public CLS_BookStructure_FielTemporal_BAL()
        {
            BookName = "Aud_FielTemporal";
        }
        /// <summary>
        /// A new collection is built on each call, so changes to one result do not affect later
        /// calls. Fields sit at X = 5, with Y rising by 20 from 45 (written as 15 * 3) to 165 and
        /// tab indexes rising by 4 from 12 to 36.
        /// </summary>
        public CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection GetFieldCollectionStructure()
        {
            CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection vList = new CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection();
            CLS_Template_Fields temp = new CLS_Template_Fields();
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = (15 * 3);
            temp.Description = "Archivo .cer";
            temp.Documentation = "";
            temp.FieldName = "RutaCertificado";
            // Both ARCHIVO fields, for the .cer and .Key inputs, allow 4000 characters in a
            // 400-wide control.
            temp.FieldType = "ARCHIVO";
            temp.isMandatory = true;
            temp.Length = 4000;
            temp.Width = 400;
            temp.SectionType = 'E';
            temp.TabIndex = 12;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 65;
            temp.Description = "Archivo .Key:";
            temp.Documentation = "";
            temp.FieldName = "RutaKey";
            temp.FieldType = "ARCHIVO";
            temp.isMandatory = true;
            temp.Length = 4000;
            temp.Width = 400;
            temp.SectionType = 'E';
            temp.TabIndex = 16;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 85;
            temp.Description = "RFC: ";
            temp.Documentation = "";
            temp.FieldName = "RFC";
            temp.FieldType = "TEXTO";
            temp.isMandatory = true;
            temp.Length = 250;
            temp.SectionType = 'E';
            temp.TabIndex = 20;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 105;
            temp.Description = "Clave Privada:";
            temp.Documentation = "";
            temp.FieldName = "ClavePrivada";
            temp.FieldType = "CLAVE";
            temp.isMandatory = true;
            temp.Length = 250;
            temp.SectionType = 'E';
            temp.TabIndex = 24;
            // This is the only field flagged with isPassword, on top of its CLAVE type.
            temp.isPassword = true;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 125;
            temp.Description = "Valido De:";
            temp.Documentation = "";
            temp.FieldName = "ValidoDe";
            // From here on isMandatory is not set, so the two dates and the notify flag keep the
            // CLS_Template_Fields default, unlike the four fields above.
            temp.FieldType = "FECHA";
            temp.Length = 250;
            temp.SectionType = 'E';
            temp.TabIndex = 28;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 145;
            temp.Description = "Valido Hasta:";
            temp.Documentation = "";
            temp.FieldName = "ValidoHasta";
            temp.FieldType = "FECHA";
            temp.Length = 250;
            temp.SectionType = 'E';
            temp.TabIndex = 32;
            vList.Add(temp);
            temp = new CLS_Template_Fields();
            temp.Coord_X = 5;
            temp.Coord_Y = 165;
            temp.Description = "Notificar:";
            temp.Documentation = "";
            temp.FieldName = "Notificar";
            temp.FieldType = "SINO";
            // The SINO field starts from the text default "0".
            temp.DefaultValue = "0";
            temp.Length = 250;
            temp.SectionType = 'E';
            temp.TabIndex = 36;
            vList.Add(temp);

            return vList;
        }

        /// <summary>
        /// The field list comes from GetFieldCollectionStructure. There is no try/catch here, so an
        /// exception, for example while reading the global login, reaches the caller unchanged.
        /// </summary>
        public LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            string vBookDescription;
            CLS_BookInfo aBookInfo;

            vBookDescription = "Book para almacenar la información de la FIEL.";

            aBookInfo = new CLS_BookInfo();
            //Pasar a la clase de estructura de eBook
            aBookInfo.ActualFolio = 1;
            aBookInfo.InitialFolio = 1;
            aBookInfo.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login;
            aBookInfo.Name = BookName;
            aBookInfo.Description = "FIEL Temporal.";
            // The header table takes the book name itself, so both follow any change to BookName.
            aBookInfo.HeaderTableName = BookName;
            aBookInfo.Status = CLS_BookInfo.eStatus.abierto;

            
            var eFactTemplate = new CLS_Template
            {
                Description = BookName,
                Version = TemplateVersion,
                Fields = GetFieldCollectionStructure()
            };

            return new CLS_BookStructure(AssemblyName, aBookInfo, vBookDescription, eFactTemplate);
        }
    }
}
