/*
 * Builds batch filter XML from lists of batch class names, both for COM clients and for grouped
 * rows. GetBatchFilterXmlString wraps all the given names in a single batch class criterion with
 * the EqualTo operator. GetBatchFilters groups rows under a comma-joined user and process key,
 * rebuilds the user and process from each key, and makes one row per group with filtering
 * disabled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Collections.Specialized;
using System.Windows.Forms;
using Galtarix.BatchFilter;

namespace Galtarix.BatchFilter
{
    [Guid("EF06F1CB-2F08-4C78-BB25-D70720B6AD42"),
    InterfaceType(ComInterfaceType.InterfaceIsDual),
    ComVisible(true)]
    public interface IBatchFilterUpgrade
    {
        string GetBatchFilterXmlString(string[] strBatchClasses, bool bBatchFilterEnable);
    }

    [Guid("0F963E5C-C6CA-4E0D-96CC-EC18013335C8"),
    ProgId("Galtarix.BatchFilter.BatchFilterUpgrade"),
    ComVisible(true),
    ClassInterface(ClassInterfaceType.None)]
    public class BatchFilterUpgrade : IBatchFilterUpgrade
    {
        public string GetBatchFilterXmlString(string[] strBatchClasses, bool bBatchFilterEnable)
        {
            // An empty array produces an empty string instead of XML with no class values.
            if (strBatchClasses.Length == 0) return string.Empty;

            BatchFilterControl.FilterCriteriaList filterCriteria = new BatchFilterControl.FilterCriteriaList();
            filterCriteria.FilteringEnabled = bBatchFilterEnable;

            FilterCriteria criteria = new FilterCriteria(FilterCriteria.CriteriaType.BatchClass);
            criteria.SetOperator(FilterCriteria.FilterOperator.EqualTo);
            criteria.ValueList = strBatchClasses;
            filterCriteria.CriteriaList.Add(criteria);

            return filterCriteria.ToXmlString();
        }

        public BatchFilterRow[] GetBatchFilters(List<BatchClassFilterRow> listBatchClassFilterRows)
        {
            List<BatchFilterRow> listBatchFilterRows = new List<BatchFilterRow>();
            NameValueCollection collection = new NameValueCollection();

            foreach (BatchClassFilterRow batchClassFilterRow in listBatchClassFilterRows)
            {
                // NameValueCollection.Add appends to an existing key, and its default comparer
                // ignores case. For example, rows (u1, 5, A), (U1, 5, B) and (u2, 5, A) give the
                // key "u1,5" with {A, B} and the key "u2,5" with {A}.
                collection.Add(BuildKey(batchClassFilterRow.UserID, batchClassFilterRow.ProcessID), batchClassFilterRow.BatchClasName);
            }

            foreach (string strKey in collection.AllKeys)
            {
                string strUserID = "";
                int nProcessID = 0;
                ParseFromKey(strKey, ref strUserID, ref nProcessID);

                string[] sBatchClasses = collection.GetValues(strKey);
                // Grouped filters are always built with filtering disabled.
                string strBatchFilterXmlString = GetBatchFilterXmlString(sBatchClasses, false);

                listBatchFilterRows.Add(new BatchFilterRow(strUserID, nProcessID, strBatchFilterXmlString));
            }

            return listBatchFilterRows.ToArray();
        }

        /// <summary>
        /// For example, user "u1" and process 5 give the key "u1,5".
        /// </summary>
        private string BuildKey(string strUserID, int nProcessID)
        {
            return strUserID + "," + nProcessID;
        }

        private void ParseFromKey(string strKey, ref string strUserID, ref int nProcessID)
        {
            // Takes the text before the first comma as the user ID and the second field as the
            // process ID, so this reverses BuildKey only when the user ID contains no comma.
            strUserID = strKey.Split(',')[0];
            nProcessID = Int32.Parse(strKey.Split(',')[1]);
        }
    }
}
