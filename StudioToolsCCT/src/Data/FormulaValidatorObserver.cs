/*
 * Checks an XML file against an XSD file and records whether any validation error occurred. The
 * constructor opens a reader on the file and hooks up the error handler. SchemaFile must be set
 * before ValidateXml, which loads the schema, picks the validation type, reads the whole file and
 * closes the reader. The outcome is read from ValidationResult afterwards. Because the reader ends
 * up closed, each instance validates one file once.
 */
using System;
using Studio.Tools.CCT.Data.Interface;
using System.Xml;
using System.Xml.Schema;

namespace Studio.Tools.CCT.Data
{
    internal class FormulaValidatorObserver
        : IFormulaValidatorObserver
    {
        private string mXmlFile = String.Empty;
        private string mSchemaFile = String.Empty;

        private XmlTextReader mXmlReader;
        private XmlValidatingReader mXmlValidatingReader;

        /// <summary>
        /// Starts true; the handler and the XmlException path can only move it to false.
        /// </summary>
        private bool mValidationResult = true;

        public XmlTextReader XmlReader
        {
            get
            {
                return mXmlReader;
            }
            set
            {
                mXmlReader = value;
            }
        }

        public XmlValidatingReader XmlValidatingReader
        {
            get
            {
                return mXmlValidatingReader;
            }
            set
            {
                mXmlValidatingReader = value;
            }
        }

        public string XmlFile
        {
            get
            {
                return mXmlFile;
            }
            set
            {
                mXmlFile = value;
            }
        }

        public string SchemaFile
        {
            get
            {
                return mSchemaFile;
            }
            set
            {
                mSchemaFile = value;
            }
        }

        public bool ValidationResult
        {
            get
            {
                return mValidationResult;
            }
            set
            {
                mValidationResult = value;
            }
        }


        public FormulaValidatorObserver(string xmlFile)
        {
            mValidationResult = true;
            mXmlReader = new XmlTextReader(xmlFile);
            mXmlValidatingReader = new XmlValidatingReader(mXmlReader);
            
            mXmlFile = xmlFile;
            XmlFile = mXmlFile;

            mXmlValidatingReader.ValidationEventHandler += new ValidationEventHandler(mXmlValidatingReader_ValidationEventHandler);

            
        }

        /// <summary>
        /// Only error severity counts; warnings leave the result true. With a handler attached,
        /// schema errors arrive here instead of being thrown, so reading continues past them.
        /// </summary>
        void mXmlValidatingReader_ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            if (e.Severity == XmlSeverityType.Error)
            {
                ValidationResult = false;
            }
            return;
        }

        public void ValidateXml(string xmlFile, XMLSchemaType eSchema)
        {
            // read XML
            if (mXmlValidatingReader != null && !string.IsNullOrEmpty(SchemaFile))
            {
                try
                {
                    // XSD schema for the formula CCT files
                    XmlSchemaCollection myXmlSchemaCollection = new XmlSchemaCollection();
                    // The schema reader is closed right after Add, because the collection has
                    // already read and compiled the schema.
                    using (XmlTextReader schemaReader = new XmlTextReader(SchemaFile))
                    {
                        myXmlSchemaCollection.Add(null, schemaReader);
                    }
                    mXmlValidatingReader.Schemas.Add(myXmlSchemaCollection);

                    // Unknown values fall back to XSD validation, the same as eSchema.
                    switch (eSchema)
                    {
                        case XMLSchemaType.eDTD:
                            mXmlValidatingReader.ValidationType = ValidationType.DTD;
                            break;
                        case XMLSchemaType.eSchema:
                            mXmlValidatingReader.ValidationType = ValidationType.Schema;
                            break;
                        case XMLSchemaType.eXDR:
                            mXmlValidatingReader.ValidationType = ValidationType.XDR;
                            break;
                        default:
                            mXmlValidatingReader.ValidationType = ValidationType.Schema;
                            break;
                    }

                    // Reading every node is what drives validation, so the loop needs no body.
                    while (mXmlValidatingReader.Read())
                    {
                    }
                }
                catch (XmlException)
                {
                    // Only XmlException is handled here.
                    if (mXmlValidatingReader != null)
                    {
                        mXmlValidatingReader.Close();
                    }
                    // Malformed XML counts as failed validation. The reader has already been
                    // closed, so the return skips the closing step below.
                    ValidationResult = false;
                    return;
                }
            }

            // The reader opened in the constructor is closed once the file has been validated.
            if (mXmlValidatingReader != null)
            {
                // Also reached when SchemaFile is empty; then nothing was read and
                // ValidationResult stays true.
                mXmlValidatingReader.Close();
            }
        }

        public void Notify()
        {
        }
    }
}
