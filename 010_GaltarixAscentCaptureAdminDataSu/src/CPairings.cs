/*
 * Rewrites configured values in batch-definition records and builds a reusable XSLT from the same
 * configuration. The PathSubstitutions constructor loads Old/New pairs from the configuration XML
 * into a case-insensitive table. It also runs an embedded stylesheet over that configuration and
 * compiles the output as a second transform, which XmlSubstitution uses. When any pair exists,
 * DoSubstitutions opens one transaction, rewrites ImageDir, release-setup fields and custom
 * property values, and commits; on any exception it rolls back and rethrows. ComDisposer releases
 * each COM command and recordset at the end of its using block.
 */
using System;
using System.IO;
using System.Resources;
using System.Reflection;
using System.Xml;
using System.Collections;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Text;
using System.Runtime.InteropServices;
using System.Collections.Specialized;
using Galtarix.RENLETEC.Error;
using Galtarix.ACConfiguration;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
	/// <summary>
	/// Wraps any value for a using block; Dispose calls ReleaseComObject only when the value is
	/// non-null and a COM object, and ignores other values.
	/// </summary>
	public class ComDisposer : IDisposable
	{
		private object comObject;

		public ComDisposer(object comObject)
		{
			this.comObject = comObject;
		}

		public void Dispose()
		{
			if (comObject != null && Marshal.IsComObject(comObject))
			{
				Marshal.ReleaseComObject(comObject);
			}
		}
	}

	public class PathSubstitutions
	{
		private Hashtable substitutions;
		private XslCompiledTransform xslCustomStringStorageTransform;
		/// <summary>
		/// False unless the write-only ValidatePath property is set, which must happen before
		/// DoSubstitutions for path checks to run.
		/// </summary>
		private bool m_bValidatePath;
   
		public PathSubstitutions()
		{
			// Keys compare case-insensitively, so a pair with Old "C:\Images" also matches a
			// stored "c:\images".
			substitutions = CollectionsUtil.CreateCaseInsensitiveHashtable();		
			xslCustomStringStorageTransform = new XslCompiledTransform();
			
			XmlDocument ACConfigDoc = new XmlDocument();
	
			IACConfig AcfConfigDoc = new ACConfig();
			AcfConfigDoc.Initialize(null, null);
			ACConfigDoc.LoadXml(AcfConfigDoc.Read());
 
			XmlNodeList nodeList;
			// The predicate skips Replace elements whose Old or New attribute is empty or absent,
			// so the table never holds an empty key.
			nodeList = ACConfigDoc.SelectNodes("/ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']");
			foreach ( XmlNode node in nodeList )
			{
				string oldValue = node.Attributes["Old"].Value;
				string newValue = node.Attributes["New"].Value;
				// Indexer assignment instead of Add means a repeated Old value keeps the last New
				// value rather than throwing.
				substitutions[ oldValue ] = newValue;
			}

			ResourceManager resourceManager = new ResourceManager("Galtarix.AscentCapture.AdminDataSubstitution.Resource", Assembly.GetExecutingAssembly());
			
			XmlDocument xslt = new XmlDocument();
			// The embedded stylesheet turns the configuration into another stylesheet; that output
			// is buffered as a string, reparsed and compiled into the field kept for
			// XmlSubstitution.
			xslt.LoadXml(resourceManager.GetString("ACConfigToCustomStringStorageXsl"));
			IXPathNavigable xpath = xslt.CreateNavigator();
			
			XslCompiledTransform acxmlTranform = new XslCompiledTransform();
			acxmlTranform.Load(xpath, null, null);

			StringWriter stringWriter = new StringWriter();

			XmlTextWriter xtw = new XmlTextWriter(stringWriter);
			acxmlTranform.Transform(ACConfigDoc.CreateNavigator(), null, xtw);

			XmlDocument customStringStorageDocForXslTransform = new XmlDocument();
			customStringStorageDocForXslTransform.LoadXml(stringWriter.ToString());
			xslCustomStringStorageTransform.Load(customStringStorageDocForXslTransform.CreateNavigator(), null, null);
		}

		public bool ValidatePath
		{
			set
			{
				m_bValidatePath = value;
			}
		}

		public bool HasSubstitution()
		{
			return substitutions.Count > 0;
		}

		public string Substitution(string value, string defaultValue)
		{
			// Matches whole values only: with pair "C:\A" to "D:\A", "C:\A" returns "D:\A", but
			// "C:\A\sub" returns defaultValue.
			if ( substitutions.Contains(value) )
			{
				return (string)substitutions[value];
			}
			else
			{
				return defaultValue;
			}
		}

		/// <summary>
		/// Parses value as XML with no resolver and with entities expanded, then returns the text
		/// written by the compiled transform; malformed input makes the reader throw.
		/// </summary>
		public string XmlSubstitution(string value)
		{
			StringReader valueReader = new StringReader (value);
			XmlTextReader valueXmlReader = new XmlTextReader(valueReader);
			valueXmlReader.XmlResolver = null;
			valueXmlReader.EntityHandling = EntityHandling.ExpandEntities;
			XPathDocument xpathCustomString = new XPathDocument(valueXmlReader);
			StringWriter stringWriter = new StringWriter();
			XmlTextWriter xtw = new XmlTextWriter(stringWriter);
  
			xslCustomStringStorageTransform.Transform(xpathCustomString, null, xtw);
			return stringWriter.ToString();
		}

		public void DoSubstitutions(IKdoDatabase database, Int32 batchDefId)
		{
			// With no pairs, nothing is opened or touched in the database.
			if (HasSubstitution())
			{
				try
				{
					database.BeginTransaction();

					// Both steps share one transaction, so a failure in the release-setup step,
					// such as a failed path check, also undoes the ImageDir changes.
					SubstituteImageDir(database, batchDefId);
					SubstituteReleaseSetups(database, batchDefId);

					database.CommitTransaction();
				}
				catch (Exception)
				{
					// Rollback is attempted only while the database reports an open transaction,
					// and the original exception is then rethrown unchanged.
					if (database.IsInTransaction)
					{
						database.RollbackTransaction();
					}
					throw;
				}
			}
		}

		private void SubstituteImageDir(IKdoDatabase database, Int32 batchDefId)
		{
			IKdoCommand command = database.GetNewCommand("qryBatchDef_FromID", CommandType.cmdPredefined);
			using (new ComDisposer(command))
			{
				command.AddParameter("BatchDefID", batchDefId, ParameterDirection.pdInput, ParameterType.ptInt);
				IKdoRecordset recordset = command.OpenRecordset();
				using (new ComDisposer(recordset))
				{
					// ImageDir is not flagged as a path, so it is never checked by
					// ValidateSubstitutionPath.
					SubstituteValues(recordset, new SubstitutionField("ImageDir"));
				}
			}
		}

		private void SubstituteReleaseSetups(IKdoDatabase database, Int32 nBatchDefId)
		{
			IKdoCommand command = database.GetNewCommand("qryReleaseSetup_002", CommandType.cmdPredefined);
			using (new ComDisposer(command))
			{
				command.AddParameter("BatchDefID", nBatchDefId, ParameterDirection.pdInput, ParameterType.ptInt);
				IKdoRecordset recordset = command.OpenRecordset();
				using (new ComDisposer(recordset))
				{
					recordset.Table = "ReleaseSetup";
					// ConnectString is substituted but never path-checked; the three directory
					// fields are checked when validation is on.
					SubstitutionField[] arrSubstitutionFields = new SubstitutionField[] {
						new SubstitutionField("ConnectString"),
						new SubstitutionField("ReleaseDir", true),
						new SubstitutionField("TextFileDir", true),
						new SubstitutionField("GaltarixPDFDir", true)
					};
					SubstituteValues(recordset, arrSubstitutionFields);
				}
			}
			// Runs after the release-setup command and recordset have been released.
			SubstituteCustomProperties(database, nBatchDefId);
		}

		internal class SubstitutionField
		{
			private string m_strFieldName;
			private bool m_bPathSubstitution;

			public SubstitutionField(string strFieldName)
				: this(strFieldName, false) {}

			public SubstitutionField(string strFieldName, bool bPathSubstitution)
			{
				m_strFieldName = strFieldName;
				m_bPathSubstitution = bPathSubstitution;
			}

			public string FieldName
			{
				get { return m_strFieldName; }
			}

			public bool PathSubstitution
			{
				get { return m_bPathSubstitution; }
			}
		}

		/// <summary>
		/// Because the default equals the old value, an unmatched non-empty field is written back
		/// unchanged and Update is still called for it. An empty field stays empty and is skipped.
		/// </summary>
		private void SubstituteValues(IKdoRecordset recordset, params SubstitutionField[] arrSubstitutionFields)
		{
			while (!recordset.EOF)
			{
				foreach (SubstitutionField substitutionField in arrSubstitutionFields)
				{
					string strOldFieldValue = recordset.get_FieldValueString(substitutionField.FieldName);
					string strNewFieldValue = Substitution(strOldFieldValue, strOldFieldValue);
					if (strNewFieldValue.Length > 0)
					{
						if (m_bValidatePath && (substitutionField.PathSubstitution))
						{
							ValidateSubstitutionPath(strNewFieldValue);
						}
						recordset.set_FieldValue(substitutionField.FieldName, strNewFieldValue);
						recordset.Update();
					}
				}
				recordset.MoveNext();
			}

		}

		private void SubstituteCustomProperties(IKdoDatabase kdoDb, int nBatchDefId)
		{
			IKdoCommand kdoCommand = kdoDb.GetNewCommand("procGetReleaseSetupCustomProps", CommandType.cmdProc);
			using (new ComDisposer(kdoCommand))
			{				
				kdoCommand.AddParameter("lBatchDefID", nBatchDefId, ParameterDirection.pdInput, ParameterType.ptInt);
				IKdoRecordset kdoRecordsetCPs = kdoCommand.OpenRecordset();
				using (new ComDisposer(kdoRecordsetCPs))
				{
					kdoRecordsetCPs.Table = "CustomProperty";
 
					while (!kdoRecordsetCPs.EOF)
					{						
						string strOldCPValue = kdoRecordsetCPs.get_FieldValueString("Value");
						// Unlike SubstituteValues, the default here is empty, so custom properties
						// with no matching pair are skipped and not rewritten.
						string strNewCPValue = Substitution(strOldCPValue, string.Empty);

						if (strNewCPValue.Length > 0)
						{
							// The path flag comes from each row's PathSubstitution column; any
							// nonzero value counts as a path.
							bool bIsPathSubstitution = (kdoRecordsetCPs.get_FieldValueShort("PathSubstitution") != 0);

							if (m_bValidatePath && bIsPathSubstitution)
							{ 
								ValidateSubstitutionPath(strNewCPValue);
							}
							
							kdoRecordsetCPs.set_FieldValue("Value", strNewCPValue);
							kdoRecordsetCPs.Update();							
						}
						kdoRecordsetCPs.MoveNext();
					}
				}
			}
		}

		private void ValidateSubstitutionPath(string strPath)
		{
			try
			{
				// GetAttributes succeeds for existing files or directories and throws otherwise.
				// Any exception it raises becomes a DorvolinException carrying resource message
				// 100 formatted with the original message.
				File.GetAttributes(strPath);
			}
			catch (Exception ex)
			{
				DorvolinResourceManager resMgr = new DorvolinResourceManager("Galtarix.AscentCapture.AdminDataSubstitution.Resource");
				string strMessage = resMgr.GetFormattedString(100, ex.Message);
				throw new DorvolinException("AdminDataSubstitution", 100, strMessage);
			}
		}
	}
}
