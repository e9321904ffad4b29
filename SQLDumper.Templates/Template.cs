/*
 * Loads and saves a template as an XML file whose SQLDumper root holds config, options,
 * connection, data and output sections, each mapped to one section object. Loading finds sections
 * by name, so their order in the file does not matter, but the calls must run in a set order:
 * options before data, because AlwaysInsertBrackets shapes table lookups, and connection before
 * data, because loading data opens the database and lists its tables. Saving rebuilds the whole
 * file from the section objects and writes only checked tables, views and columns. Any failure in
 * either direction reaches the caller as an ApplicationException wrapping the cause.
 */
using System;
using System.Xml;
using Bririvo.Utilities;
using static Bririvo.Core.Types;
using SQLDumper.Core.Commons;
using SQLDumper.Core.Structure;
using SQLDumper.Resources;

namespace SQLDumper.Templates
{
    public class Template
    {
        /// <summary>
        /// Every section object exists from construction, so the Load methods can assign into them
        /// directly.
        /// </summary>
        public Template()
        {
            ConfigDef = new ConfigurationDef { FlushBufferFrequency = 750, EnableProgressStatus = true, EnableAcceleratorVersion = true };

            ConnDef = new ConnectionDef();

            DataDef = new DataDef();

            OutputDef = new OutputDef();
            ScriptOptDef = new ScriptingOptionsDef();
        }

        /// <summary>
        /// Set only when the file has a SQLDumper root with children, and before any section is
        /// read, so it names the file even if a later section fails.
        /// </summary>
        public String CurrentTemplateFileName { get; private set; }

        public ConfigurationDef ConfigDef { get; set; }

        public ConnectionDef ConnDef { get; set; }

        public DataDef DataDef { get; set; }

        public ScriptingOptionsDef ScriptOptDef { get; set; }

        public OutputDef OutputDef { get; set; }

        public void LoadTemplate(String filePath)
        {
            // A missing SQLDumper root, or one with no children, loads nothing and throws nothing,
            // and the current values stay in place.
            try
            {
                // Create a new XML document.
                XmlDocument xmlDoc = new XmlDocument();

                //Load XML for memory
                xmlDoc.Load(filePath);

                //Load main Element
                if (xmlDoc["SQLDumper"] != null)
                {
                    //Get main element
                    XmlElement xmlElem = xmlDoc["SQLDumper"];

                    //Validate xmlElements
                    if (xmlElem.HasChildNodes)
                    {
                        CurrentTemplateFileName = filePath;
                        // Order matters: options must precede data because LoadTemplateData and
                        // Loading use AlwaysInsertBrackets, and connection must precede data
                        // because FillTablesViewsTab queries through ConnDef.SqlInfo.
                        LoadTemplateConfiguration(xmlElem);
                        LoadTemplateScriptingOptions(xmlElem);
                        LoadTemplateConnection(xmlElem);
                        LoadTemplateData(xmlElem);
                        LoadTemplateOutput(xmlElem);
                    }
                }
            }
            catch (Exception ex)
            {
                // Every failure, including an unknown auth method or a failed connection, reaches
                // the caller as this ApplicationException, with the original as inner exception.
                throw new ApplicationException(Language.Errors_LoadingTemplates, ex);
            }
        }

        public void SaveTemplate(String filePath)
        {
            try
            {
                //Create a new XML document.
                XmlDocument xmlDoc = new XmlDocument();

                //Root Element
                xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "no"));
                // Sections are written in a different order than LoadTemplate reads them, which
                // works because each one is found by element name.
                XmlElement docElem = xmlDoc.CreateElement("SQLDumper");

                docElem.AppendChild(SaveTemplateConfiguration(xmlDoc));
                docElem.AppendChild(SaveTemplateConnection(xmlDoc));
                docElem.AppendChild(SaveTemplateData(xmlDoc));
                docElem.AppendChild(SaveTemplateScriptingOptions(xmlDoc));
                docElem.AppendChild(SaveTemplateOutput(xmlDoc));

                //Save main document
                xmlDoc.AppendChild(docElem);
                // XmlDocument.Save overwrites any existing file at filePath.
                xmlDoc.Save(filePath);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(Language.Errors_SavingTemplates, ex);
            }
        }

        /// <summary>
        /// The same key encrypts login and password on save and decrypts them on load, so changing
        /// it stops credentials in previously saved files from decrypting correctly.
        /// </summary>
        private const String EncodingKey = "ENCRYPTION_KEY_PLACEHOLDER";

        private XmlElement SaveTemplateConfiguration(XmlDocument document)
        {
            XmlElement rootXML = XmlHelper.CreateElement(document, "config");
            // Booleans are written as 1 or 0 through Convert.ToInt16 and read back by
            // Format.ToXmlBoolean in LoadTemplateConfiguration.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "EnableAcceleratorVersion", Convert.ToInt16(ConfigDef.EnableAcceleratorVersion)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "EnableProgressStatus", Convert.ToInt16(ConfigDef.EnableProgressStatus)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "FlushBufferFrequency", ConfigDef.FlushBufferFrequency.ToString()));

            return rootXML;
        }

        private XmlElement SaveTemplateConnection(XmlDocument document)
        {
            XmlElement rootXML = XmlHelper.CreateElement(document, "connection");
            // The description text is stored, not the enum; assigning it back on load maps it to
            // AuthMethod again.
            rootXML.AppendChild(XmlHelper.CreateElement(document, "auth_method", ConnDef.AuthMethodDescription));

            rootXML.AppendChild(XmlHelper.CreateElement(document, "server", ConnDef.Server));
            rootXML.AppendChild(XmlHelper.CreateElement(document, "database", ConnDef.Database));

            Encryption64 encryptDecrypt = new Encryption64();
            
            // Login and password are stored only as Base64 output of Encryption64 with
            // EncodingKey, and LoadTemplateConnection reverses this with the same key.
            rootXML.AppendChild(XmlHelper.CreateElement(document, "login", encryptDecrypt.EncryptToBase64String(ConnDef.Username, EncodingKey)));

            rootXML.AppendChild(XmlHelper.CreateElement(document, "password", encryptDecrypt.EncryptToBase64String(ConnDef.Password, EncodingKey)));

            return rootXML;
        }

        private XmlElement SaveTemplateScriptingOptions(XmlDocument document)
        {
            XmlElement rootXML = XmlHelper.CreateElement(document, "options");

            // Each flag becomes a 1 or 0 attribute; these names must match those read in
            // LoadTemplateScriptingOptions, so renaming one side alone breaks the round trip for
            // that option.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "one_file_per_table", Convert.ToInt32(ScriptOptDef.OneFileByTable)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "insert_column", Convert.ToInt32(ScriptOptDef.AlwaysInsertColumnName)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "generate_script", Convert.ToInt32(ScriptOptDef.CreateSchema)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "max_filesize", ScriptOptDef.MaxFileSize));
            // The enum is stored as its numeric value, so reordering SizeType members changes the
            // meaning of saved files.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "filesize_type", Convert.ToInt32(ScriptOptDef.FileSizeType)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "sort_tables", Convert.ToInt32(ScriptOptDef.SortTable)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "HeaderIncludesExecutionDate", Convert.ToInt16(ScriptOptDef.HeaderIncludesExecutionDate)));

            // Behaviour becomes three flags with at most one set to 1, and AddAllRecords writes
            // all three as 0; for OnlyUpdateRecords the attributes come out as 0, 0 and 1.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "addOnlyNewRecords", Convert.ToInt32(ScriptOptDef.ExecutingBehaviour.Equals(ScriptingOptionsDef.ScriptingBehaviour.AddOnlyNewRecords))));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "addNewUpdateExistingRecords", Convert.ToInt32(ScriptOptDef.ExecutingBehaviour.Equals(ScriptingOptionsDef.ScriptingBehaviour.AddNewAndUpdateExistingRecords))));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "OnlyUpdateRecords", Convert.ToInt32(ScriptOptDef.ExecutingBehaviour.Equals(ScriptingOptionsDef.ScriptingBehaviour.OnlyUpdateRecords))));

            // SetGOEachNStatements is written as a number, not as a flag.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "SetGOEachNStatement", ScriptOptDef.SetGOEachNStatements));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "SetNoCountOn", Convert.ToInt32(ScriptOptDef.SetNoCountOnOption)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "IgnoreTimeInDatetimeCols", Convert.ToInt32(ScriptOptDef.IgnoreTimeInDateTime)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "SetIdentityOnOff", Convert.ToInt32(ScriptOptDef.SetIdentityOnOff)));
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "AlwaysInsertBrackets", Convert.ToInt32(ScriptOptDef.AlwaysInsertBrackets)));

            return rootXML;
        }

        /// <summary>
        /// Produces a data element with tables, views and sqlQuerys children; SetTablesInfo adds
        /// only checked entries, so an empty tables element means no table was selected.
        /// </summary>
        private XmlElement SaveTemplateData(XmlDocument document)
        {
            XmlElement rootElement = null;
            XmlElement docElem = null;

            XmlElement rootXML = XmlHelper.CreateElement(document, "data");
            docElem = XmlHelper.CreateElement(document, "tables");
            SetTablesInfo(document, docElem, DataDef.Tables, "table");
            rootXML.AppendChild(docElem);

            //Writing info for Views
            docElem = XmlHelper.CreateElement(document, "views");
            SetTablesInfo(document, docElem, DataDef.Views, "view");
            rootXML.AppendChild(docElem);

            //Save SQL queries
            rootElement = XmlHelper.CreateElement(document, "sqlQuerys");
            // Each query becomes a tsql element under sqlQuerys with brackets stripped from its
            // name; LoadTemplateData passes that name back to TSqlQuery together with
            // AlwaysInsertBrackets.
            if (DataDef.SqlQueries != null)
            {
                for (int i = 0; i < DataDef.SqlQueries.Count; i++)
                {
                    docElem = XmlHelper.CreateElement(document, "tsql");

                    docElem.AppendChild(XmlHelper.CreateElement(document, "name", Filter.UnsetBrackets(DataDef.SqlQueries[i].TableName)));
                    docElem.AppendChild(XmlHelper.CreateElement(document, "query", DataDef.SqlQueries[i].TSqlStatement));

                    rootElement.AppendChild(docElem);
                }
            }
            rootXML.AppendChild(rootElement);
            return rootXML;
        }

        private XmlElement SaveTemplateOutput(XmlDocument document)
        {
            XmlElement rootXML = XmlHelper.CreateElement(document, "output");
            // The custom file-name flag is written as a 1 or 0 attribute, while file and folder
            // are child elements.
            rootXML.Attributes.Append(XmlHelper.CreateAttribute(document, "setOutputFile", Convert.ToInt16(OutputDef.CustomOutputFileName)));
            rootXML.AppendChild(XmlHelper.CreateElement(document, "file", OutputDef.OutputFileName));
            rootXML.AppendChild(XmlHelper.CreateElement(document, "folder", OutputDef.OutputDirPath));

            XmlElement xmlRoot = XmlHelper.CreateElement(document, "encoding");
            // The predefined encoding is stored by numeric value and the custom one as text;
            // LoadTemplateOutput reads both from this encoding element.
            xmlRoot.Attributes.Append(XmlHelper.CreateAttribute(document, "predefined", (Int32)(OutputDef.PredefinedEncoding)));
            xmlRoot.Attributes.Append(XmlHelper.CreateAttribute(document, "custom", OutputDef.Encoding));
            rootXML.AppendChild(xmlRoot);
            
            return rootXML;
        }

        private void LoadTemplateConfiguration(XmlElement xmlElem)
        {
            // Without a config element the constructor defaults stay: both flags true and
            // FlushBufferFrequency 750.
            XmlElement element = xmlElem["config"];
            if (element != null)
            {
                ConfigDef.EnableAcceleratorVersion = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "EnableAcceleratorVersion"));
                ConfigDef.EnableProgressStatus = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "EnableProgressStatus"));
                // The stored text is parsed with Format.ToInt and widened into the long property.
                ConfigDef.FlushBufferFrequency = Format.ToInt(XmlHelper.LoadAttrValue(element, "FlushBufferFrequency"));
            }
        }

        private void LoadTemplateConnection(XmlElement xmlElem)
        {
            XmlElement element = xmlElem["connection"];
            if (element.HasChildNodes)
            {
                // The setter maps the description to AuthMethod and throws ApplicationException
                // for any text it does not know.
                ConnDef.AuthMethodDescription = XmlHelper.LoadItemData(element, "auth_method");

                switch (ConnDef.AuthMethodDescription)
                {
                    case AuthenticationMethodDescription.SQLServer:
                        ConnDef.AuthMethod = AuthenticationMethod.SQLServer;
                        break;
                    case AuthenticationMethodDescription.Windows:
                        ConnDef.AuthMethod = AuthenticationMethod.Windows;
                        break;
                    default: throw new Exception("Invalid Authentication Method");
                }

                ConnDef.Server = XmlHelper.LoadItemData(element, "server");

                // Only the database name is trimmed; the server text is used as stored.
                ConnDef.Database = XmlHelper.LoadItemData(element, "database").Trim();

                Encryption64 encryptDecrypt = new Encryption64();

                // Values must have been written by SaveTemplateConnection with the same
                // EncodingKey to decrypt correctly.
                ConnDef.Username = encryptDecrypt.DecryptFromBase64String(XmlHelper.LoadItemData(element, "login"), EncodingKey);

                ConnDef.Password = encryptDecrypt.DecryptFromBase64String(XmlHelper.LoadItemData(element, "password"), EncodingKey);

                // Opens the connection during loading; LoadTemplateData then reads the table and
                // view lists through this SqlInfo, so it must run after this method.
                ConnDef.SqlInfo = new Core.Dynamic.SqlServerInfo(Bririvo.Core.Sql.Connect.ToDatabase(ConnDef.AuthMethod, ConnDef.Server, ConnDef.Username, ConnDef.Password, ConnDef.Database), ConnDef.Database);
            }
        }

        private void LoadTemplateData(XmlElement xmlElem)
        {
            String fullTableName;
            Table ti = null;

            // The table and view lists are first rebuilt from the live database; the saved entries
            // below only mark and configure entries found in those lists.
            Loading.FillTablesViewsTab(this);

            //Load main element for data
            XmlElement dataElement = xmlElem["data"];
            if (dataElement.HasChildNodes)
            {
                if (dataElement["tables"].HasChildNodes)
                {
                    foreach (XmlNode table in dataElement["tables"].ChildNodes)
                    {
                        // Saved names had their brackets removed, so they are bracketed again with
                        // the same AlwaysInsertBrackets flag that ProcessInfo passes to each
                        // Table, which lets the lookup match; only a result with a positive ID is
                        // marked and configured.
                        fullTableName = Filter.SetBrackets(table.Attributes["name"].Value, ScriptOptDef.AlwaysInsertBrackets);
                        ti = Find.Table(DataDef.Tables, fullTableName);
                        if (ti.ID > 0)
                        {
                            // Top is restored first; GetColumnInfo then clears and re-selects the
                            // columns listed in the file.
                            ti.Top = Format.ToInt(XmlHelper.LoadAttrValue(table, "top"));
                            ti.Checked = true;
                            GetColumnInfo(ti, table);
                        }
                    }
                }

                if (dataElement["views"].HasChildNodes)
                {
                    foreach (XmlNode view in dataElement["views"].ChildNodes)
                    {
                        // Views go through the same steps as tables, looked up in DataDef.Views.
                        fullTableName = Filter.SetBrackets(view.Attributes["name"].Value, ScriptOptDef.AlwaysInsertBrackets);
                        ti = Find.Table(DataDef.Views, fullTableName);
                        if (ti.ID > 0)
                        {
                            ti.Top = Format.ToInt(XmlHelper.LoadAttrValue(view, "top"));
                            ti.Checked = true;
                            GetColumnInfo(ti, view);
                        }
                    }
                }

                //Load elder TSQL queries
                if (dataElement["tsql"] != null)
                {
                    if (dataElement["tsql"].HasChildNodes)
                    {
                        // A single tsql element directly under data is the older layout; it is
                        // added only when its name or its query is non-empty.
                        if (!String.IsNullOrEmpty(XmlHelper.LoadItemData(dataElement["tsql"], "name")) || !String.IsNullOrEmpty(XmlHelper.LoadItemData(dataElement["tsql"], "query")))
                        {
                            DataDef.SqlQueries.Add(new TSqlQuery(XmlHelper.LoadItemData(dataElement["tsql"], "name"), XmlHelper.LoadItemData(dataElement["tsql"], "query"), ScriptOptDef.AlwaysInsertBrackets));
                        }
                    }
                }

                //Load new TSQL queries
                if (dataElement["sqlQuerys"] != null)
                {
                    if (dataElement["sqlQuerys"].HasChildNodes)
                    {
                        // The newer layout holds any number of tsql elements under sqlQuerys, each
                        // added without an emptiness check, so a file with both layouts yields
                        // both sets of queries.
                        foreach (XmlNode query in dataElement["sqlQuerys"].ChildNodes)
                        {
                            DataDef.SqlQueries.Add(new TSqlQuery(XmlHelper.LoadItemData(query, "name"), XmlHelper.LoadItemData(query, "query"), ScriptOptDef.AlwaysInsertBrackets));
                        }
                    }
                }
            }
        }

        private void LoadTemplateScriptingOptions(XmlElement xmlElem)
        {
            XmlElement element = xmlElem["options"];

            ScriptOptDef.OneFileByTable = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "one_file_per_table"));
            ScriptOptDef.AlwaysInsertColumnName = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "insert_column"));
            ScriptOptDef.CreateSchema = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "generate_script"));
            // MaxFileSize and FileSizeType go through Convert.ToInt32 rather than Format.ToInt,
            // and the size type is cast from its stored number.
            ScriptOptDef.MaxFileSize = Convert.ToInt32(XmlHelper.LoadAttrValue(element, "max_filesize"));
            ScriptOptDef.FileSizeType = (Core.Types.SizeType)Convert.ToInt32(XmlHelper.LoadAttrValue(element, "filesize_type"));
            // update_if_exists is read into CheckUpdateIfExists, which later overrides whatever
            // behaviour the flags select.
            ScriptOptDef.CheckUpdateIfExists = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "update_if_exists"));
            ScriptOptDef.SortTable = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "sort_tables"));

            ScriptOptDef.HeaderIncludesExecutionDate = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "HeaderIncludesExecutionDate"));

            //Setting behaviour
            if (Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "addOnlyNewRecords")))
            {
                // Flags are tested in order and the first one set wins: addOnlyNewRecords=1
                // together with OnlyUpdateRecords=1 gives AddOnlyNewRecords, and none set gives
                // AddAllRecords.
                ScriptOptDef.ExecutingBehaviour = ScriptingOptionsDef.ScriptingBehaviour.AddOnlyNewRecords;
            }
            else if (Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "addNewUpdateExistingRecords")))
            {
                ScriptOptDef.ExecutingBehaviour = ScriptingOptionsDef.ScriptingBehaviour.AddNewAndUpdateExistingRecords;
            }
            else if (Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "OnlyUpdateRecords")))
            {
                ScriptOptDef.ExecutingBehaviour = ScriptingOptionsDef.ScriptingBehaviour.OnlyUpdateRecords;
            }
            else
            {
                ScriptOptDef.ExecutingBehaviour = ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords;
            }

            // Applied after the flags, so a true update_if_exists forces
            // AddNewAndUpdateExistingRecords whatever the flags said.
            if (ScriptOptDef.CheckUpdateIfExists)
            {
                ScriptOptDef.ExecutingBehaviour = ScriptingOptionsDef.ScriptingBehaviour.AddNewAndUpdateExistingRecords;
            }

            ScriptOptDef.SetNoCountOnOption = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "SetNoCountOn"));
            ScriptOptDef.SetGOEachNStatements = Format.ToInt(XmlHelper.LoadAttrValue(element, "SetGOEachNStatement"));

            ScriptOptDef.IgnoreTimeInDateTime = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "IgnoreTimeInDatetimeCols"));

            ScriptOptDef.SetIdentityOnOff = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "SetIdentityOnOff"));

            // This value must be loaded before LoadTemplateData runs, because table names and
            // queries are bracketed according to it.
            ScriptOptDef.AlwaysInsertBrackets = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "AlwaysInsertBrackets"));
        }

        private void LoadTemplateOutput(XmlElement xmlElem)
        {
            XmlElement element = xmlElem["output"];
            // Reads the output section; element is then narrowed to its encoding child for the two
            // encoding values.
            OutputDef.CustomOutputFileName = Format.ToXmlBoolean(XmlHelper.LoadAttrValue(element, "setOutputFile"));
            OutputDef.OutputFileName = XmlHelper.LoadItemData(element, "file");
            OutputDef.OutputDirPath = XmlHelper.LoadItemData(element, "folder");

            element = element["encoding"];

            OutputDef.Encoding = XmlHelper.LoadAttrValue(element, "custom");
            // The number is cast straight to EncodingTypes, matching the numeric form that
            // SaveTemplateOutput writes.
            OutputDef.PredefinedEncoding = (EncodingTypes)Format.ToInt(XmlHelper.LoadAttrValue(element, "predefined"));
        }

        /// <summary>
        /// Unchecks every column first, so after loading only the columns listed in the file are
        /// selected; a table saved with an empty columns element ends with none checked.
        /// </summary>
        private void GetColumnInfo(Table ti, XmlNode xmlNode)
        {
            Column ci = null;
            foreach (Column colInfo in ti.Columns)
            {
                colInfo.Checked = false;
            }
            if (xmlNode["columns"] != null)
            {
                if (xmlNode["columns"].HasChildNodes)
                {
                    foreach (XmlElement column in xmlNode["columns"].ChildNodes)
                    {
                        // Each column is matched by its saved name, then its where clause, order
                        // index and direction are restored from the attributes that SetTablesInfo
                        // writes.
                        ci = ti.FindColumn(column.InnerText);
                        ci.Checked = true;

                        ci.WhereClause = XmlHelper.LoadAttrValue(column, "where");
                        ci.OrderByIndex = Format.ToInt(XmlHelper.LoadAttrValue(column, "orderByIndex"));
                        ci.OrderByDirection = Core.Helpers.Translator.StringToOrderByDirection(XmlHelper.LoadAttrValue(column, "orderByDirection"));
                    }
                }
            }
        }

        /// <summary>
        /// Writes one rootElem element per checked table, named without brackets; unchecked tables
        /// are left out entirely, and on load GetColumnInfo unchecks any column not listed.
        /// </summary>
        private void SetTablesInfo(XmlDocument document, XmlElement xmlElem, System.Collections.Generic.List<Table> lstTables, String rootElem)
        {
            Table ti = null;
            Column ci = null;
            String orderBuffer = String.Empty;
            XmlElement docElem = null;

            if (lstTables.Count > 0)
            {
                for (int i = 0; i < lstTables.Count; i++)
                {
                    ti = lstTables[i];
                    if (ti.Checked)
                    {
                        docElem = XmlHelper.CreateElement(document, rootElem);
                        docElem.Attributes.Append(XmlHelper.CreateAttribute(document, "name", Filter.UnsetBrackets(ti.BigName)));

                        // Top is written only when it is positive, so a zero or negative Top
                        // leaves the attribute out.
                        if (ti.Top > 0)
                        {
                            docElem.Attributes.Append(XmlHelper.CreateAttribute(document, "top", ti.Top));
                        }

                        // The columns element is always added, even when no column is checked.
                        docElem.AppendChild(XmlHelper.CreateElement(document, "columns"));

                        if (ti.Columns.Count > 0)
                        {
                            for (int j = 0; j < ti.Columns.Count; j++)
                            {
                                ci = ti.Columns[j];
                                if (ci.Checked)
                                {
                                    XmlElement columnElement = XmlHelper.CreateElement(document, "column", Filter.UnsetBrackets(ci.Name));
                                    // Each attribute is written only when it carries a value: a
                                    // non-empty where clause, an order index above 0, or a
                                    // direction the translator renders as non-empty text. A
                                    // checked column with OrderByIndex 2 and no where clause gets
                                    // orderByIndex, plus orderByDirection only if that text is
                                    // non-empty.
                                    if (!String.IsNullOrEmpty(ci.WhereClause))
                                    {
                                        columnElement.Attributes.Append(XmlHelper.CreateAttribute(document, "where", ci.WhereClause));
                                    }
                                    if (ci.OrderByIndex > 0)
                                    {
                                        columnElement.Attributes.Append(XmlHelper.CreateAttribute(document, "orderByIndex", ci.OrderByIndex));
                                    }
                                    orderBuffer = Core.Helpers.Translator.OrderByDirectionToString(ci.OrderByDirection);
                                    if (!String.IsNullOrEmpty(orderBuffer))
                                    {
                                        columnElement.Attributes.Append(XmlHelper.CreateAttribute(document, "orderByDirection", orderBuffer));
                                    }

                                    docElem["columns"].AppendChild(columnElement);
                                }
                            }
                        }
                        xmlElem.AppendChild(docElem);
                    }
                }
            }
        }
    }
}
