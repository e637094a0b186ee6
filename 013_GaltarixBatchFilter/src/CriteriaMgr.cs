/*
 * Keeps a count of how many filter criteria of each type are in use, with a maximum for each type,
 * behind one shared instance. Initialize must run before any other member, because every other
 * method walks m_criteriaTypeLimits, which stays null until then. Callers reserve a type with
 * UseCriteriaType and release it with FreeCriteriaType. AvailableTypeNames lists the localized
 * names of the types whose used count is still below their maximum. The BatchField and Queue
 * maximums are recomputed from boolean flags whenever those flags are set.
 */
using System;
using System.Collections.Generic;

namespace Galtarix.BatchFilter
{
    public sealed class CriteriaMgr
    {
        // define the singleton instance
        static readonly CriteriaMgr instance = new CriteriaMgr();

        // how many times each criteria type has been used
        class CriteriaTypeLimit
        {
            public FilterCriteria.CriteriaType type;
            public int used;
            /// <summary>
            /// Upper bound for used: a type can be reserved only while used is below max, so a max
            /// of 0 both hides the type and blocks it.
            /// </summary>
            public int max;
        }
        /// <summary>
        /// Holds one entry per CriteriaType value and is built by Initialize.
        /// </summary>
        private CriteriaTypeLimit[] m_criteriaTypeLimits;
        private bool m_enableBatchFields;
        /// <summary>
        /// The BatchField maximum becomes 1 only when both this flag and m_enableBatchFields are
        /// true.
        /// </summary>
        private bool m_BatchFieldsAllowed;
        /// <summary>
        /// Starts true, which matches the maximum of 1 that Initialize gives Queue; the array
        /// changes only when the QueueAllowed setter runs.
        /// </summary>
        private bool m_bQueueAllowed = true;

        //---------------------------------------------------------------
        private CriteriaMgr()
        {
        }

        //---------------------------------------------------------------
        public void Initialize()
        {
            // set up the array with each criteria type and their limits.
            // Need to do this here because it calls "FilterCriteria.TypeName()",
            // which needs to be initialized first.
            FilterCriteria.CriteriaType[] types = (FilterCriteria.CriteriaType[])Enum.GetValues(typeof(FilterCriteria.CriteriaType));
            // Enum.GetValues returns every value sorted by its underlying value, so the array has
            // one slot per type in that order.
            m_criteriaTypeLimits = new CriteriaTypeLimit[types.Length];
            for (int i = 0; i < m_criteriaTypeLimits.Length; i++)
            {
                m_criteriaTypeLimits[i] = new CriteriaTypeLimit();
                m_criteriaTypeLimits[i].type = types[i];
                // Rebuilding the array discards earlier counts, so calling Initialize again sets
                // all usage to zero and returns BatchField to 0 and Queue to 1, whatever the flags
                // say.
                m_criteriaTypeLimits[i].used = 0;
                if (types[i] == FilterCriteria.CriteriaType.None)
                {
                    m_criteriaTypeLimits[i].max = 0;
                }
                else if (types[i] == FilterCriteria.CriteriaType.BatchField)
                {
                    m_criteriaTypeLimits[i].max = 0; // do not allow batch fields until SBS tells us it's legal to do so
                }
                else
                {
                    m_criteriaTypeLimits[i].max = 1; // one criteria of each specific type allowed
                }
            }
        }

        //---------------------------------------------------------------
        public static CriteriaMgr Instance
        {
            get { return CriteriaMgr.instance;  }
        }

        //---------------------------------------------------------------
        // Return the names of all criteria types that are still available.
        //---------------------------------------------------------------
        public string[] AvailableTypeNames
        {
            get { return GetAvailableCriteriaTypeNames(); }
        }

        //---------------------------------------------------------------
        public bool BatchFieldsAllowed
        {
            get { return m_BatchFieldsAllowed; }
            set
            {
                m_BatchFieldsAllowed = value;
                // Recomputes the BatchField maximum at once but leaves used alone, so lowering the
                // maximum below used only hides the type until enough criteria are freed.
                UpdateBatchFieldLimit();
            }
        }

        //---------------------------------------------------------------
        public bool BatchFieldsEnabled
        {
            get { return m_enableBatchFields; }
            set
            {
                m_enableBatchFields = value;
                UpdateBatchFieldLimit();
            }
        }

        //---------------------------------------------------------------
        public bool QueueAllowed
        {
            get { return m_bQueueAllowed; }
            set 
            {
                m_bQueueAllowed = value;
                UpdateQueueLimit();
            }
        }

        //---------------------------------------------------------------
        // Allowed maximum is 1 (if m_enableBatchFields is true), else it is 0.
        //---------------------------------------------------------------
        private void UpdateBatchFieldLimit()
        {
            for (int i = 0; i < m_criteriaTypeLimits.Length; i++)
            {
                if (m_criteriaTypeLimits[i].type == FilterCriteria.CriteriaType.BatchField)
                {
                    // Example: allowed true and enabled false give 0, so BatchField drops out of
                    // AvailableTypeNames and UseCriteriaType refuses it.
                    m_criteriaTypeLimits[i].max = (m_BatchFieldsAllowed && m_enableBatchFields) ? 1 : 0; // only one is allowed
                    break;
                }
            }
        }

        //---------------------------------------------------------------
        // Allowed maximum is 1 (if m_bQueueAllowed is true), else it is 0.
        //---------------------------------------------------------------
        private void UpdateQueueLimit()
        {
            for (int i = 0; i < m_criteriaTypeLimits.Length; i++)
            {
                if (m_criteriaTypeLimits[i].type == FilterCriteria.CriteriaType.Queue)
                {
                    m_criteriaTypeLimits[i].max = (m_bQueueAllowed) ? 1 : 0; // only one is allowed
                    break;
                }
            }
        }

        //---------------------------------------------------------------
        // Return the names of all criteria types that are still available.
        //---------------------------------------------------------------
        private string[] GetAvailableCriteriaTypeNames()
        {
            List<string> names = new List<string>();
            foreach (CriteriaTypeLimit limit in m_criteriaTypeLimits)
            {
                // Types with a max of 0, such as None, never appear here, and a type with max 1
                // and used 1 is left out until it is freed.
                if (limit.used < limit.max)
                    names.Add(FilterCriteria.TypeNameLocalized(limit.type));
            }
            // convert the list to an array
            return names.ToArray(); 
        }

        //---------------------------------------------------------------
        public bool UseCriteriaType(FilterCriteria.CriteriaType type)
        {
            bool success = false;
            foreach (CriteriaTypeLimit limit in m_criteriaTypeLimits)
            {
                if (limit.type == type)
                {
                    // Example: Queue with max 1 and used 0 succeeds and used becomes 1, while a
                    // second call returns false and leaves used at 1. A type that is not in the
                    // array also returns false.
                    if (limit.used < limit.max)
                    {
                        limit.used++;
                        success = true;
                    }
                    break;
                }
            }
            return success;
        }

        //---------------------------------------------------------------
        public bool FreeCriteriaType(FilterCriteria.CriteriaType type)
        {
            foreach (CriteriaTypeLimit limit in m_criteriaTypeLimits)
            {
                if (limit.type == type)
                {
                    // No lower bound is checked, and the method returns true whether or not the
                    // type was found.
                    limit.used--;
                    break;
                }
            }
            return true;
        }
    }
}
