/*
 * Helpers for polling and retry intervals: fill combo boxes with three localized time-unit labels,
 * convert between seconds and whole minutes, hours or days, and mark "never poll" or "never retry"
 * by storing the interval as a negative number. A negative interval can still be passed to
 * ConvertTime, because the sign is removed before converting.
 */
using System;
using System.Windows.Forms;

namespace Galtarix.Acis.Admin
{

    internal class PollingUtility
    {

        // テキスト置き換え
        internal static void InitComboBox(params ComboBox[] cbo)
        {
            // The labels are fetched once, and the same array is added to every combo box passed
            // in; calling with no combo boxes does nothing.
            object[] o = new object[] { new ACISRemoteRes().GetString("TimeUnit1") ,new ACISRemoteRes().GetString("TimeUnit2"),new ACISRemoteRes().GetString("TimeUnit3") };
            foreach(ComboBox c in cbo){
                c.Items.Clear();
                c.Items.AddRange(o);
            }
        }

        internal static int ConvertTime(int nInputTime, int nTimeType)
        {
            return ConvertTime(nInputTime, ref nTimeType);
        }
        /// <summary>
        /// With nTimeType -1, nInputTime is seconds, and the largest whole unit is chosen and
        /// written back through the ref. For example, 7200 is not a multiple of 86400 but is a
        /// multiple of 3600, so the type becomes 1 and 2 is returned. 90 falls through to type 0
        /// and truncates to 1. Types 0, 1 and 2 instead turn a count into seconds by multiplying by
        /// 60, 3600 or 86400.
        /// </summary>
        internal static int ConvertTime(int nInputTime, ref int nTimeType)
        {
            // The sign is dropped first, so a negative "never" value converts as its magnitude;
            // zero throws.
            nInputTime = Math.Abs(nInputTime);
            if (nInputTime <= 0)
                throw new ArgumentOutOfRangeException(nInputTime.ToString());

            int value = 0;
            if (nTimeType == -1)//auto converting
            {
                if (nInputTime % (24 * 3600) == 0)//day
                {
                    nTimeType = 2;
                    value = nInputTime / (24 * 3600);
                }
                else if (nInputTime % 3600 == 0)
                {
                    nTimeType = 1;
                    value = nInputTime / 3600;
                }
                else
                {
                    nTimeType = 0;
                    value = nInputTime / 60;
                }
            }
            else
            {
                switch (nTimeType)
                {
                    case 0:
                        value = nInputTime * 60;
                        break;
                    case 1:
                        value = nInputTime * 3600;
                        break;
                    case 2:
                        value = nInputTime * 3600 *24;
                        break;
                    // An unknown type leaves value at 0, and the range check after the switch then
                    // throws.
                    default:
                        break;
                }
            }
            if (nTimeType != -1 && nTimeType != 0 && nTimeType != 1 && nTimeType != 2)
                throw new ArgumentOutOfRangeException(nTimeType.ToString());//fail.
            return value;
        }

        #region Never Poll
        internal static int GetNeverPollVal(int nCurrentTime)
        {
            return PollingUtility.GetNegativeVal(nCurrentTime);
        }
        internal static bool IsNeverPoll(int nCurrentTime)
        {
            return PollingUtility.IsNegativeVal(nCurrentTime);
        }
        #endregion

        #region Never Retry
        internal static int GetNeverRetryVal(int nCurrentTime)
        {
            return PollingUtility.GetNegativeVal(nCurrentTime);
        }
        internal static bool IsNeverRetry(int nCurrentTime)
        {
            return PollingUtility.IsNegativeVal(nCurrentTime);
        }
        #endregion

        /// <summary>
        /// Positive values are negated, while zero and negative values come back unchanged, so
        /// calling this twice still gives a negative value.
        /// </summary>
        private static int GetNegativeVal(int nVal)
        {
            int nResult = nVal;
            if (Math.Sign(nVal) == 1)
            {
                nResult = -nVal;
            }
            return nResult;

        }
        /// <summary>
        /// Only strictly negative values count, so zero is not read as the "never" marker.
        /// </summary>
        private static bool IsNegativeVal(int nVal)
        {
            bool bResult = false;
            if (Math.Sign(nVal) == -1)
            {
                bResult = true;
            }
            return bResult;
        }

    }
}
