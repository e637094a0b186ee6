using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Galtarix.IKdoLib;

namespace Galtarix.DBCopy
{
    /// <summary>
    /// A table of an object (AcMap.xml) with the tables under it. A row is an element named after its
    /// table, its columns as attributes (NULL left out), the rows of the tables under it as children.
    /// </summary>
    internal class TableMap
    {
        public string Name, Key, ParentKey, NameColumn;
        public List<TableMap> Children = new List<TableMap>();
        /// <summary>Columns that hold another table's key: Column, Name (the attribute of the referenced row's name), Table, Key, NameColumn.</summary>
        public List<XElement> References = new List<XElement>();

        private static readonly string sm_strDefaultFile = Path.Combine(Path.GetDirectoryName(new Uri(typeof(TableMap).Assembly.CodeBase).LocalPath), "AcMap.xml");

        /// <summary>The table strTable with those under it, from the mapping file (by default the one beside this library).</summary>
        public static TableMap Load(string strFile, string strTable)
        {
            XElement oRoot = XmlFile.Load(string.IsNullOrEmpty(strFile) ? sm_strDefaultFile : strFile).Root;
            XElement oTable = oRoot.Descendants("Table").FirstOrDefault(e => (string)e.Attribute("Name") == strTable);
            if (oTable == null)
                throw new InvalidOperationException("The mapping file has no table " + strTable);
            return From(oTable);
        }

        private static TableMap From(XElement oTable)
        {
            TableMap oMap = new TableMap { Name = (string)oTable.Attribute("Name"), Key = (string)oTable.Attribute("Key"),
                ParentKey = (string)oTable.Attribute("ParentKey"), NameColumn = (string)oTable.Attribute("NameColumn") };
            oMap.Children.AddRange(oTable.Elements("Table").Select(From));
            oMap.References.AddRange(oTable.Elements("Reference"));
            return oMap;
        }

        public XElement Read(KdoDatabase oDb, int nKey)
        {
            KdoRecordset oRs = Db.Query(oDb, "SELECT * FROM " + Name + " WHERE " + Key + " = @p0", nKey);
            return oRs.EOF ? null : Read(oDb, oRs, Db.Columns(oDb, Name));
        }

        private XElement Read(KdoDatabase oDb, KdoRecordset oRs, List<string> oColumns)
        {
            XElement oRow = new XElement(Name);
            foreach (string strColumn in oColumns)
            {
                object o = oRs.get_FieldValue(strColumn);
                if (o != null)
                    oRow.SetAttributeValue(strColumn, Db.Text(o));
            }
            foreach (XElement oReference in References)
            {
                KdoRecordset oName = Db.Query(oDb, "SELECT " + (string)oReference.Attribute("NameColumn") + " FROM " + (string)oReference.Attribute("Table") +
                    " WHERE " + (string)oReference.Attribute("Key") + " = @p0", oRs.get_FieldValue((string)oReference.Attribute("Column")));
                if (!oName.EOF)
                    oRow.SetAttributeValue((string)oReference.Attribute("Name"), oName.get_FieldValueString(0));
            }
            foreach (TableMap oChild in Children)
            {
                List<string> oChildColumns = Db.Columns(oDb, oChild.Name);
                for (KdoRecordset oRs2 = Db.Query(oDb, "SELECT * FROM " + oChild.Name + " WHERE " + oChild.ParentKey + " = @p0", oRs.get_FieldValue(Key)); !oRs2.EOF; oRs2.MoveNext())
                    oRow.Add(oChild.Read(oDb, oRs2, oChildColumns));
            }
            return oRow;
        }

        /// <summary>The key of the first object of that name, or null.</summary>
        public int? FindByName(KdoDatabase oDb, string strName)
        {
            KdoRecordset oRs = Db.Query(oDb, "SELECT " + Key + " FROM " + Name + " WHERE " + NameColumn + " = @p0 COLLATE NOCASE ORDER BY " + Key, strName);
            return oRs.EOF ? (int?)null : oRs.get_FieldValueLong(0);
        }

        /// <summary>
        /// Adds the row with the rows under it (each with new keys); answers its key. A row whose
        /// referenced row (by name) is not here waits in DBCopyPendingRow (answering null) until
        /// ResolvePending finds it.
        /// </summary>
        public object Insert(KdoDatabase oDb, XElement oRow, object oParentKey)
        {
            List<string> oColumns = Db.Columns(oDb, Name);
            oRow = new XElement(oRow);
            foreach (XElement oReference in References)
            {
                string strName = (string)oRow.Attribute((string)oReference.Attribute("Name"));
                if (strName == null)
                    continue;
                KdoRecordset oFound = Db.Query(oDb, "SELECT " + (string)oReference.Attribute("Key") + " FROM " + (string)oReference.Attribute("Table") +
                    " WHERE " + (string)oReference.Attribute("NameColumn") + " = @p0 COLLATE NOCASE", strName);
                if (oFound.EOF)
                {
                    Db.Execute(oDb, "INSERT INTO DBCopyPendingRow (TableName, ParentKey, RowXml) VALUES (@p0, @p1, @p2)", Name, oParentKey, oRow.ToString(SaveOptions.DisableFormatting));
                    return null;
                }
                oRow.SetAttributeValue((string)oReference.Attribute("Column"), oFound.get_FieldValueLong(0));
            }
            KdoRecordset oRs = oDb.OpenTableForInsert(Name);
            oRs.AddNew();
            foreach (XAttribute oAttribute in oRow.Attributes())
            {
                string strColumn = oAttribute.Name.LocalName;
                if (strColumn != Key && strColumn != ParentKey && oColumns.Contains(strColumn))
                    oRs.set_FieldValue(strColumn, oAttribute.Value);
            }
            if (ParentKey != null)
                oRs.set_FieldValue(ParentKey, oParentKey);
            oRs.Update();
            object oKey = Key == null ? null : oRs.get_FieldValue(Key);
            oRs.Close();
            InsertChildren(oDb, oRow, oKey);
            return oKey;
        }

        private void InsertChildren(KdoDatabase oDb, XElement oRow, object oKey)
        {
            foreach (TableMap oChild in Children)
                foreach (XElement oChildRow in oRow.Elements(oChild.Name))
                    oChild.Insert(oDb, oChildRow, oKey);
        }

        /// <summary>Gives the row of that key the element's values and replaces the rows under it.</summary>
        public void Update(KdoDatabase oDb, XElement oRow, int nKey)
        {
            List<string> oColumns = Db.Columns(oDb, Name).Where(c => c != Key).ToList();
            List<object> oValues = oColumns.Select(c => (object)(string)oRow.Attribute(c)).ToList();
            oValues.Add(nKey);
            Db.Execute(oDb, "UPDATE " + Name + " SET " + string.Join(", ", oColumns.Select((c, i) => c + " = @p" + i)) +
                " WHERE " + Key + " = @p" + oColumns.Count, oValues.ToArray());
            DeleteChildren(oDb, nKey);
            InsertChildren(oDb, oRow, nKey);
        }

        private void DeleteChildren(KdoDatabase oDb, object oKey)
        {
            foreach (TableMap oChild in Children)
            {
                if (oChild.Children.Count > 0)
                    for (KdoRecordset oRs = Db.Query(oDb, "SELECT " + oChild.Key + " FROM " + oChild.Name + " WHERE " + oChild.ParentKey + " = @p0", oKey); !oRs.EOF; oRs.MoveNext())
                        oChild.DeleteChildren(oDb, oRs.get_FieldValue(0));
                Db.Execute(oDb, "DELETE FROM " + oChild.Name + " WHERE " + oChild.ParentKey + " = @p0", oKey);
                Db.Execute(oDb, "DELETE FROM DBCopyPendingRow WHERE TableName = @p0 AND ParentKey = @p1", oChild.Name, oKey);
            }
        }

        /// <summary>Adds the waiting rows whose referenced rows are here now.</summary>
        public static void ResolvePending(KdoDatabase oDb, string strFile)
        {
            List<Tuple<string, object, string>> oRows = new List<Tuple<string, object, string>>();
            for (KdoRecordset oRs = oDb.OpenRecordset("SELECT * FROM DBCopyPendingRow"); !oRs.EOF; oRs.MoveNext())
                oRows.Add(Tuple.Create(oRs.get_FieldValueString("TableName"), oRs.get_FieldValue("ParentKey"), oRs.get_FieldValueString("RowXml")));
            oDb.Execute("DELETE FROM DBCopyPendingRow");
            foreach (Tuple<string, object, string> oRow in oRows)
                Load(strFile, oRow.Item1).Insert(oDb, XElement.Parse(oRow.Item3), oRow.Item2);
        }

        /// <summary>
        /// Imports an object by its name: a new one is added; one that exists is left alone
        /// (CreateNewIfNotExist, answering null), added again under a free name "name (n)"
        /// (DuplicateIfExist) or given the element's values (UpdateIfExist).
        /// </summary>
        public int? Import(KdoDatabase oDb, XElement oRow, TransferModes eMode, out BatchDefModifiedData.BatchDefDuplicateStatus eStatus)
        {
            string strName = (string)oRow.Attribute(NameColumn);
            int? nExisting = FindByName(oDb, strName);
            eStatus = BatchDefModifiedData.BatchDefDuplicateStatus.BatchDefDupImportNew;
            if (nExisting != null)
            {
                if (eMode == TransferModes.CreateNewIfNotExist)
                    return null;
                if (eMode == TransferModes.UpdateIfExist)
                {
                    eStatus = BatchDefModifiedData.BatchDefDuplicateStatus.BatchDefDupImportUpdate;
                    Update(oDb, oRow, nExisting.Value);
                    return nExisting;
                }
                eStatus = BatchDefModifiedData.BatchDefDuplicateStatus.BatchDefDupImportDuplicate;
                int n = 2;
                while (FindByName(oDb, strName + " (" + n + ")") != null)
                    n++;
                oRow = new XElement(oRow);
                oRow.SetAttributeValue(NameColumn, strName + " (" + n + ")");
            }
            return Convert.ToInt32(Insert(oDb, oRow, null));
        }

        /// <summary>The document type definition of this table's element and those under it.</summary>
        public void WriteDefinition(KdoDatabase oDb, TextWriter oWriter)
        {
            oWriter.WriteLine("<!ELEMENT {0} {1}>", Name, Children.Count == 0 ? "EMPTY" : "(" + string.Join("|", Children.Select(c => c.Name)) + ")*");
            oWriter.WriteLine("<!ATTLIST {0}{1}>", Name, string.Concat(Db.Columns(oDb, Name).Concat(References.Select(r => (string)r.Attribute("Name"))).Select(c => "\n    " + c + " CDATA #IMPLIED")));
            foreach (TableMap oChild in Children)
                oChild.WriteDefinition(oDb, oWriter);
        }
    }

    /// <summary>SQL with values as parameters @p0, @p1, ... through the data layer.</summary>
    internal static class Db
    {
        public static KdoRecordset Query(KdoDatabase oDb, string strSql, params object[] aoValues)
        {
            return Command(oDb, strSql, aoValues).OpenRecordset();
        }

        public static int Execute(KdoDatabase oDb, string strSql, params object[] aoValues)
        {
            return Command(oDb, strSql, aoValues).Execute();
        }

        private static KdoCommand Command(KdoDatabase oDb, string strSql, object[] aoValues)
        {
            KdoCommand oCommand = oDb.GetNewCommand(strSql);
            for (int i = 0; i < aoValues.Length; i++)
                oCommand.AddParameter("p" + i, aoValues[i]);
            return oCommand;
        }

        public static List<string> Columns(KdoDatabase oDb, string strTable)
        {
            List<string> oColumns = new List<string>();
            for (KdoRecordset oRs = oDb.OpenRecordset("PRAGMA table_info(" + strTable + ")"); !oRs.EOF; oRs.MoveNext())
                oColumns.Add(oRs.get_FieldValueString("name"));
            return oColumns;
        }

        /// <summary>A stored value as text; a date in the form the data layer writes.</summary>
        public static string Text(object o)
        {
            return o is DateTime ? ((DateTime)o).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : Convert.ToString(o, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>XML files read and written through file streams (the callers' paths may hold backslashes).</summary>
    internal static class XmlFile
    {
        public static XDocument Load(string strFile)
        {
            using (Stream oStream = File.OpenRead(strFile))
            using (XmlReader oReader = XmlReader.Create(oStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore }))
                return XDocument.Load(oReader);
        }

        /// <summary>Writes the document, with a document type naming strDefinitionFile when one is given.</summary>
        public static void Save(XElement oRoot, string strFile, string strDefinitionFile)
        {
            XDocument oDoc = new XDocument(new XDeclaration("1.0", "utf-8", null));
            if (!string.IsNullOrEmpty(strDefinitionFile))
                oDoc.Add(new XDocumentType(oRoot.Name.LocalName, null, strDefinitionFile, null));
            oDoc.Add(oRoot);
            using (Stream oStream = File.Create(strFile))
                oDoc.Save(oStream);
        }
    }
}
