using System;
using System.Collections;
using System.Globalization;


namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Represents a selectable date range for report filters.
	/// </summary>
	internal class DateRangeItem
	{
		/// <summary>
		/// The values start at 1, and PossibleValues loops from All to LastDateRangeValue, so a new
		/// range must go before CustomDate or the alias must be moved with it. The number is also
		/// part of each description's resource key, e.g. "DateRangeDesc4" for ThisMonth.
		/// </summary>
		public enum DateRangeEnum { All = 1, Today, ThisWeek, ThisMonth, ThisYear, Yesterday, LastWeek, LastMonth, LastYear, Last12Months, CustomDate, LastDateRangeValue = CustomDate };

		private readonly DateRangeEnum m_eType;
		private readonly DateTime m_dtmStart;
		private readonly DateTime m_dtmEnd;

		/// <summary>
		/// Returns the minimum date of a date range.
		/// </summary>
		public static DateTime MinDate { get { return new DateTime(2000, 1, 1, 0, 0, 0, 0); } }

		/// <summary>
		/// Returns the maximum date of a date range.
		/// </summary>
		public static DateTime MaxDate { get { return new DateTime(2999, 12, 31, 23, 59, 59); } }

		/// <summary>
		/// Returns the default date type.
		/// </summary>
		public static DateRangeEnum Default { get { return DateRangeEnum.ThisMonth; } }

		/// <summary>
		/// Gets the FirstDateOfWeek based on the Windows locale setting first day of the week.
		/// </summary>
		private static DateTime FirstDateOfWeek
		{ 
			get 
			{ 
				int nFirstDayOfWeek = (int) DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek;
				int nTodaysDayOfWeek = (int) DateTime.Today.DayOfWeek;
				// Days since the locale's first weekday. With a Monday start on a Sunday, 0 - 1 =
				// -1 becomes 6, which goes back to the Monday before.
				int nDiff = nTodaysDayOfWeek - nFirstDayOfWeek;

				if (nDiff < 0)
				{
					nDiff += 7;
				}

				// Today is read again here and in the caller, so a call made across midnight can
				// mix dates from two days.
				return DateTime.Today - new TimeSpan(nDiff, 0, 0, 0); 
			} 
		}

		/// <summary>
		/// Gets an array of possible date ranges.
		/// </summary>
		public static ArrayList PossibleValues
		{
			get
			{
				ArrayList arrDateRanges = new ArrayList();
				for (int nDateRange = (int) DateRangeEnum.All; nDateRange <= (int) DateRangeItem.DateRangeEnum.LastDateRangeValue; nDateRange++)
				{
					DateRangeItem oDateRange = new DateRangeItem((DateRangeEnum) nDateRange);
					arrDateRanges.Add(oDateRange);
				}
				return arrDateRanges;
			}
		}

		/// <summary>
		/// Constructor for the DateRange class
		/// </summary>
		/// <param name="eValue">Enum setting of the Date Range type. e.g. Today, This Week, Last Week, etc...</param>
		/// <param name="dtmStart">Starting date if custom date range is being used.</param>
		/// <param name="dtmEnd">Ending date if custom date range is being used.</param>
		public DateRangeItem(DateRangeEnum eValue, DateTime dtmStart, DateTime dtmEnd)
		{
			m_eType = eValue;
			m_dtmStart = dtmStart;
			m_dtmEnd = dtmEnd;
		}

		/// <summary>
		/// Constructor for the DateRange class
		/// </summary>
		/// <param name="eValue">Enum setting of the Date Range type. e.g. Today, This Week, Last Week, etc...</param>
		public DateRangeItem(DateRangeEnum eValue)
		{
			m_eType = eValue;
			switch(Type)
			{
				case DateRangeEnum.All:
					m_dtmStart = MinDate;
					m_dtmEnd = MaxDate;
					break;
				case DateRangeEnum.Today:
					m_dtmStart = DateTime.Today;
					m_dtmEnd = DateTime.Today;
					break;
				case DateRangeEnum.ThisWeek :
					m_dtmStart = FirstDateOfWeek;
					// FirstDateOfWeek is read a second time; if midnight passes between the two
					// reads, the start and end can come from different weeks.
					m_dtmEnd = FirstDateOfWeek.AddDays(6);
					break;
				case DateRangeEnum.ThisMonth:
					m_dtmStart = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1);
					// The first day of next month minus one day gives the last day of this month,
					// whatever the month length; for February 2024 that is the 29th.
					m_dtmEnd = m_dtmStart.AddMonths(1).AddDays(-1);
					break;
				case DateRangeEnum.ThisYear:
					m_dtmStart = new DateTime(DateTime.Today.Year, 1, 1);
					m_dtmEnd = new DateTime(DateTime.Today.Year, 12, 31);
					break;
				case DateRangeEnum.Yesterday :
					m_dtmStart = DateTime.Today.AddDays(-1);
					m_dtmEnd = Start;
					break;
				case DateRangeEnum.LastWeek :
					m_dtmStart = FirstDateOfWeek - new TimeSpan(7, 0, 0, 0);
					m_dtmEnd = m_dtmStart.AddDays(6);
					break;
				case DateRangeEnum.LastMonth :
					// The day before the 1st of this month is the last day of last month, which
					// also handles January rolling back to December.
					m_dtmEnd = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1).AddDays(-1);
					m_dtmStart = new DateTime(m_dtmEnd.Year, m_dtmEnd.Month, 1);
					break;
				case DateRangeEnum.LastYear :
					m_dtmStart = new DateTime(DateTime.Today.Year - 1, 1, 1);
					m_dtmEnd = new DateTime(DateTime.Today.Year-1, 12, 31);
					break;
				case DateRangeEnum.Last12Months :
					// A year back plus one day gives 12 months that end today. From 2024-03-15
					// that is 2023-03-16 through 2024-03-15.
					m_dtmStart = DateTime.Today.AddYears(-1).AddDays(1);
					m_dtmEnd = DateTime.Today;
					break;
				case DateRangeEnum.CustomDate :
					break;
			}

			//This is done to get the last hour of the day into the recordset for the reports.
			if (((Type != DateRangeEnum.CustomDate) && (eValue != DateRangeEnum.All))) 
				m_dtmEnd = End.AddHours(23).AddMinutes(59);
		}

		/// <summary>
		/// Gets the start date for the date range.
		/// </summary>
		public DateTime Start { get { return m_dtmStart; } }

		/// <summary>
		/// Gets the end date for the date range.
		/// </summary>
		public DateTime End { get { return m_dtmEnd; } }

		/// <summary>
		/// Gets the date range type.
		/// </summary>
		public DateRangeEnum Type { get { return m_eType; } }

		/// <summary>
		/// Returns a string representation of DateRangeItem that is used in the UI.
		/// </summary>
		/// <returns>Returns a string representation of DateRangeItem that is used in the UI.</returns>
		public override string ToString() { return ReportViewerRes.GetDateRangeDescription(Type); }
	}
}
