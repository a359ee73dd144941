/*
 * Builds the eBook description of a certificate book: a CLS_BookInfo with folio, status and user
 * data, plus a versioned template of six header fields stacked in one column. Both are returned
 * together as a CLS_BookStructure. GetCertificateBookStructure builds everything fresh on each
 * call and keeps nothing between calls. AlterTableCertificateTable only forwards to the data-layer
 * object created in the constructor.
 */
using System;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer.DBS;


namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.DBS
{
    public class CLS_BookStructure_Cetificate_BAL
    {

        /// <summary>
        /// As a public const, this value is copied into each referencing assembly when that
        /// assembly is compiled, so a change reaches those callers only after they are rebuilt; it
        /// becomes the template Version below.
        /// </summary>
        public const string TemplateVersion = "4.0.8.3";

        public string ConnectionString { get; set; }

        CLS_BookStructure_Certificate_DAL CertificateDAO;

        public CLS_BookStructure_Cetificate_BAL()
        {
            CertificateDAO = new CLS_BookStructure_Certificate_DAL();
        }

        /// <summary>
        /// The assembly name is passed unchanged to the CLS_BookStructure constructor; every other
        /// value is fixed in this method.
        /// </summary>
        public CLS_BookStructure GetCertificateBookStructure(string _AssemblyName)
        {
            try
            {
                //	DEFINICION DE CAMPOS DEL LIBRO
                CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection aFieldCollection;
                CLS_Template_Fields aField;
                string aBookDescription;
                CLS_BookInfo aBookInfo;
                int aHeaderTabIndex;

                int aPosition;
                int aGab;

                // Every field sits at X = 5, and field N (counting from zero) sits at Y = 5 +
                // 20*N, so the six fields land at Y 5, 25, 45, 65, 85 and 105.
                aPosition = 5;
                // Tab indexes start at 0 and rise by 5 per field, giving 0 through 25 in the same
                // top-to-bottom order as the layout.
                aHeaderTabIndex = 0;
                aGab = 20;

                aBookDescription = "Book para almacenar los datos de los certificados que se utilizan para generar el comprobante fiscal digital.";

                aBookInfo = new CLS_BookInfo();
                //Pasar a la clase de estructura de eBook
                aBookInfo.ActualFolio = 1;
                aBookInfo.InitialFolio = 1;
                // LastUser is read from the shared global login at call time; any exception raised
                // while reading it is caught below and rewrapped.
                aBookInfo.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login;
                aBookInfo.Name = "eFact_Certificates";
                aBookInfo.Description = "Certificados";
                aBookInfo.Status = CLS_BookInfo.eStatus.abierto;
                aBookInfo.IsInternalBook = true;

                aFieldCollection = new CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection();

                //	Encabezado
                //No Serie
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition;
                aField.Description = "No. Serie";
                aField.Documentation = "Número de serie del certificado.";
                aField.FieldName = "SerialNumber";
                aField.FieldType = "TEXTO";
                // All six header fields are mandatory, editable and in section 'E'; only type,
                // length, letter and width differ between them.
                aField.isMandatory = true;
                aField.Length = 50;
                aField.Letter = "";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex;
                aFieldCollection.Add(aField);

                //Fecha Inicio
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition + (aGab);
                aField.Description = "Fecha Inicio";
                aField.Documentation = "Fecha de inicio de la vigencia del certificado.";
                aField.FieldName = "ValidFrom";
                aField.FieldType = "FECHA";
                aField.isMandatory = true;
                aField.Length = 0;
                aField.Letter = "";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex + 5;
                aFieldCollection.Add(aField);

                //Fecha Fin
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition + (aGab * 2);
                aField.Description = "Fecha Expiración";
                aField.Documentation = "Fecha de expiración del certificado.";
                aField.FieldName = "ValidTo";
                aField.FieldType = "FECHA";
                aField.isMandatory = true;
                aField.Length = 0;
                aField.Letter = "";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex + 10;
                aFieldCollection.Add(aField);

                //Activo
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition + (aGab * 3);
                aField.Description = "Activo";
                aField.Documentation = "Indica si el certificado está activo para los usuarios.";
                aField.FieldName = "Active";
                aField.FieldType = "NUMERO";
                aField.isMandatory = true;
                aField.Length = 0;
                // The two NUMERO fields are the only ones given a non-empty Letter: A here and B
                // for PrivateKeyLength.
                aField.Letter = "A";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex + 15;
                aFieldCollection.Add(aField);

                //Datos
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition + (aGab * 4);
                aField.Description = "Datos";
                aField.Documentation = "Contiene los datos o caracteres que representan el certificado.";
                aField.FieldName = "Data";
                aField.FieldType = "TEXTO";
                // This is the only multi-line field, allowing 4000 characters in a 500-wide
                // control.
                aField.MultiLine = true;
                aField.isMandatory = true;
                aField.Length = 4000;
                aField.Letter = "";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex + 20;
                aField.Width = 500;
                aFieldCollection.Add(aField);

                //Longitud Llave
                aField = new CLS_Template_Fields();
                aField.Coord_X = aPosition;
                aField.Coord_Y = aPosition + (aGab * 5);
                // The default key length is set as the text "1024", and Width 112 makes this
                // control narrower than the data field.
                aField.DefaultValue = "1024";
                aField.Description = "Longitud Llave";
                aField.Documentation = "Indica la longitud en bytes de la llave privada.";
                aField.FieldName = "PrivateKeyLength";
                aField.FieldType = "NUMERO";
                aField.isMandatory = true;
                aField.Length = 50;
                aField.Letter = "B";
                aField.Read_Only = false;
                aField.SectionType = 'E';
                aField.TabIndex = aHeaderTabIndex + 25;
                aField.Width = 112;
                aFieldCollection.Add(aField);


                // The template description reuses the book name "eFact_Certificates".
                CLS_Template eFactTemplate = new CLS_Template
                {
                    Description = aBookInfo.Name,
                    Fields = aFieldCollection,
                    Version = TemplateVersion
                };

                return new CLS_BookStructure(_AssemblyName, aBookInfo, aBookDescription, eFactTemplate);
            }
            catch (Exception e)
            {
                // Failures are written to the console with the method name as a prefix, then
                // rethrown as a plain Exception that carries only this message text, not the
                // original exception object or its stack trace.
                string vMessage = "eFact.GetCertificateBookStructure: " + e.Message;
                Console.WriteLine(vMessage);
                throw new Exception(vMessage);
            }
        }

        public void AlterTableCertificateTable()
        {
            // The schema change is left entirely to the data layer; nothing is checked or caught
            // at this level.
            CertificateDAO.AlterTableCertificateTable();
        }

    }
}
