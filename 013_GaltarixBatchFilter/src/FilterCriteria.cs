using System;
using System.IO;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace Galtarix.BatchFilter
{
	/// <summary>
	/// This class is a datatype that defines a batch filter's criteria.
	/// </summary>
	[Serializable]
	public class FilterCriteria
	{
		/// <summary>
		/// This enum defines the valid types of FilterCriteria in a BatchFilter.
		/// </summary>
		public enum CriteriaType
		{
			None,
			BatchName,
			BatchClass,
			Queue,
			Status,
			Priority,
			HasError,
			StationID,
			BatchCreationDateTime,
			BatchField,
			ScanStationID,
			ScanUser
		}
		
		/// <summary>
		/// This enum defines the valid operators in FilterCriteria.
		/// </summary>
		public enum FilterOperator
		{
			None,
			Contains,
			EqualTo,
			NotEqualTo,
			GreaterThan,
			LessThan,
			StartsWith,
			SameDateAs
		}
		
		/// <summary>
		/// Gets the English XML-safe name for this criteria's type.
		/// </summary>
		public string Name
		{
			// On read, a name that matches no type leaves the current type unchanged.
			// CriteriaType.None is written as an empty name.
			get { return TypeNameXML(m_eType); }
			set { SetTypeFromNameXML(value); }
		}
		
		/// <summary>
		/// Gets the Localized name for this criteria's type.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public string NameLocalized
		{
			get { return TypeNameLocalized(m_eType); }
		}
		
		/// <summary>
		/// Gets/Sets this criteria's type.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public CriteriaType Type
		{
			get { return m_eType; }
			set { SetType(value); }
		}
		
		/// <summary>
		/// Gets/Sets the name of the batch field for this criteria if any.
		/// </summary>
		public string BatchField
		{
			get { return m_strBatchField; }
			set { m_strBatchField = value; }
		}
		
		/// <summary>
		/// Gets the English XML-safe name for this criteria's operator.
		/// </summary>
		public string Operator
		{
			// Same rule as Name: an operator name that matches nothing is ignored, and None is
			// written as an empty string.
			get { return OperatorNameXML(m_eOperator); }
			set { SetOperatorFromNameXML(value); }
		}
		
		/// <summary>
		/// Gets/Sets the Localized name for this criteria's operator.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public string OperatorLocalized
		{
			get { return OperatorNameLocalized(m_eOperator); }
			set { SetOperatorFromNameLocalized(value); }
		}
		
		/// <summary>
		/// Gets/Sets the value serialization member for this criteria.
		/// </summary>
		public string Value
		{
			get { return m_strValue; }
			set { m_strValue = value; }
		}
		
		/// <summary>
		/// This property determines whether or not the single value we've stored contains meaningful data
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public bool ValueSpecified
		{
			// XmlSerializer writes Value only while this is true, so BatchClass criteria keep
			// their names in ValueList instead.
			get { return m_eType != CriteriaType.BatchClass; }
		}
		
		/// <summary>
		/// Gets/Sets the value (or values in the BatchClass case) for this criteria.
		/// </summary>
		[System.Xml.Serialization.XmlArrayItem("Value")]
		public string[] ValueList
		{
			get
			{
				// Returning null for every other type keeps the list out of the XML, together with
				// ValueListSpecified.
				if(m_eType == CriteriaType.BatchClass)
				{
					// Returns the stored array itself, so changes the caller makes to it change
					// this criteria.
					return m_strSelectedBatchClassNames;
				}
				
				return null;
			}
			set
			{
				// The list is accepted only when the type is already BatchClass, so Type or Name
				// must be set before ValueList. If Name arrives later when reading XML, the list
				// is dropped.
				if (m_eType == CriteriaType.BatchClass)
				{
					m_strSelectedBatchClassNames = value;
					
					// Keeps Value in step with the list, e.g. { "A", "B" } becomes "A; B".
					Value = string.Join(BatchClassNameSeparator, m_strSelectedBatchClassNames);
				}
			}
		}
		
		/// <summary>
		/// This property determines whether or not the list of values we've stored contains meaningful data
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public bool ValueListSpecified
		{
			get { return m_eType == CriteriaType.BatchClass; }
		}
		
		/// <summary>
		/// Gets the value for this criteria as an integer.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public int ValueInt
		{
			get
			{
				int n;
				
				// The integer is always parsed from the Value text. Empty or non-numeric text
				// reads as 0, so 0 cannot be told apart from no value.
				if(!int.TryParse(m_strValue, out n))
				{
					return 0;
				}

				return n;
			}
			set
			{
				// Writing Value lets the number round-trip through the serialized Value element.
				Value = value.ToString();
				m_intValue = value;
			}
		}
		
		/// <summary>
		/// Gets the separator used to join the selected batch class names.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public string BatchClassNameSeparator
		{
			get { return "; "; }
		}
		
		/// <summary>
		/// Returns whether or not this FilterCriteria is on a user-defined Batch Field
		/// </summary>
		public bool IsBatchField
		{
			get { return m_eType == CriteriaType.BatchField;}
		}
		
		/// <summary>
		/// Returns the localized names of all filter operators.
		/// </summary>
		/// <returns>A list of localized operator names</returns>
		public List<string> ValidOperators()
		{
			List<string> operators = new List<string>();
			
			// None is included and has an empty localized name, so the list starts with an empty
			// entry.
			foreach (FilterOperator filterOperator in Enum.GetValues(typeof(FilterOperator)))
			{
				operators.Add(OperatorNameLocalized(filterOperator));
			}
			
			return operators;
		}
		
		/// <summary>
		/// Gets/Sets the names of the batch classes selected for this criteria.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public string[] SelectedBatchClassNames
		{
			get { return m_strSelectedBatchClassNames; }
			set { m_strSelectedBatchClassNames = value; }
		}
		
		/// <summary>
		/// Default constructor creates blank CriteriaType.
		/// </summary>
		public FilterCriteria()
		{
			m_eType = CriteriaType.None;
		}
		
		/// <summary>
		/// This constructor creates a new FilterCriteria object of the specified type.
		/// </summary>
		/// <param name="eType">The type of FilterCriteria we want to create.</param>
		public FilterCriteria(CriteriaType eType)
		{
			m_eType = eType;
		}
		
		/// <summary>
		/// Second constructor creates a new FilterCriteria of the Localized type.
		/// </summary>
		/// <param name="strCriteriaType">
		/// The Localized representation of the CriteriaType we need to create,
		/// used to add a criteria to the local FilterCriteriaList in BatchFilter.
		/// </param>
		public FilterCriteria(string strCriteriaType)
		{
			// If no localized name matches, the type stays None.
			SetTypeFromNameLocalized(strCriteriaType);
		}
		
		/// <summary>
		/// This function serializes this FilterCriteria into an XML string.
		/// </summary>
		public string ToStringXML()
		{
			string strXML = string.Empty;

			// Because the target is a StringWriter, the XML declaration names utf-16 as the
			// encoding.
			using(StringWriter stream = new StringWriter())
			{
				using(System.Xml.XmlTextWriter writer = new System.Xml.XmlTextWriter(stream))
				{
					XmlSerializer Serializer = new XmlSerializer(typeof(FilterCriteria));
					
					Serializer.Serialize(writer, this);
					
					strXML = stream.ToString();
				}
			}

			return strXML;
		}
		
		/// <summary>
		/// Sets the filter criteria type based on a string of the localized filter description
		/// </summary>
		/// <param name="strCriteriaType">Localized string of desired filter type</param>
		public void SetTypeFromNameLocalized(string strCriteriaType)
		{
			// Display text may carry '&' mnemonics and a "(X)" accelerator. Both are stripped
			// before comparing, so "&Queue(Q)" becomes "Queue". A null argument throws here.
			string temp = strCriteriaType.Replace("&", ""); // used to remove the &
			temp = BatchFilterUtility.ReplaceLocalizedAccelerator(temp);
			
			foreach (CriteriaType type in Enum.GetValues(typeof(CriteriaType)))
			{
				// String.Compare is case-sensitive and culture-aware. The first type whose
				// localized name matches wins, and no match leaves the type unchanged.
				if (String.Compare(temp, TypeNameLocalized(type)) == 0)
				{
					SetType(type);
					return;
				}
			}
		}
		
		/// <summary>
		/// Sets the filter criteria type based on a string of the English filter description
		/// </summary>
		/// <param name="strCriteriaType">English string of desired filter type</param>
		public void SetTypeFromNameXML(string strCriteriaType)
		{
			// Compares against the fixed English names, so saved XML reads back the same whatever
			// the UI language is.
			foreach (CriteriaType type in Enum.GetValues(typeof(CriteriaType)))
			{
				if (String.Compare(strCriteriaType, TypeNameXML(type)) == 0)
				{
					SetType(type);
					return;
				}
			}
		}
		
		private void SetType(CriteriaType eType)
		{
			if (m_eType != eType)
			{
				m_eType = eType;
			}
		}

		/// <summary>
		/// Sets the filter operator based on the localized filter operator name
		/// </summary>
		/// <param name="strOperator">Localized filter operator name</param>
		public void SetOperatorFromNameLocalized(string strOperator)
		{
			// Same cleanup as SetTypeFromNameLocalized, so display text with '&' or "(X)" still
			// matches.
			string temp = strOperator.Replace("&", ""); // used to remove the &
			temp = BatchFilterUtility.ReplaceLocalizedAccelerator(temp);
			
			foreach (FilterOperator filterOperator in Enum.GetValues(typeof(FilterOperator)))
			{
				if (String.Compare(temp, OperatorNameLocalized(filterOperator)) == 0)
				{
					SetOperator(filterOperator);
					return;
				}
			}
		}
		
		/// <summary>
		/// Sets the filter operator based on the English filter operator name
		/// </summary>
		/// <param name="strOperator">English filter operator name</param>
		public void SetOperatorFromNameXML(string strOperator)
		{
			foreach (FilterOperator filterOperator in Enum.GetValues(typeof(FilterOperator)))
			{
				if (String.Compare(strOperator, OperatorNameXML(filterOperator)) == 0)
				{
					SetOperator(filterOperator);
					return;
				}
			}
		}
		
		/// <summary>
		/// Sets the Filter Operator
		/// </summary>
		/// <param name="eOperator">desired operator</param>
		public void SetOperator(FilterOperator eOperator)
		{
			if (m_eOperator != eOperator)
			{
				m_eOperator = eOperator;
			}
		}

		/// <summary>
		/// Localizable function to retrieve this criteria type's common textual name.
		/// </summary>
		/// <param name="eType">The filter criteria to get name of</param>
		/// <param name="localized">true/false</param>
		/// <returns>This criteria's type as a string.</returns>
		private static string TypeName(CriteriaType eType, bool localized)
		{
			// Types without a case, such as None, yield an empty string.
			string strRet = "";
			
			switch (eType)
			{
				case CriteriaType.BatchName:
					// The English strings are the saved form. Changing one means criteria saved
					// under the old text no longer match when loaded.
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.BatchName : "Batch name";
					break;
				case CriteriaType.BatchClass:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.BatchClass : "Batch class";
					break;
				case CriteriaType.Queue:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.Queue : "Queue";
					break;
				case CriteriaType.Status:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.Status : "Status";
					break;
				case CriteriaType.Priority:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.Priority : "Priority";
					break;
				case CriteriaType.HasError:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.HasError : "Has error";
					break;
				case CriteriaType.StationID:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.StationID : "Station ID";
					break;
				case CriteriaType.BatchCreationDateTime:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.BatchCreationDateTime : "Batch creation date/time";
					break;
				case CriteriaType.BatchField:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.BatchField : "Batch field";
					break;
				case CriteriaType.ScanStationID:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.ScanStationID : "Scan station ID";
					break;
				case CriteriaType.ScanUser:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.ScanUser : "Scan user";
					break;
			}
			
			return strRet;
		}
		
		/// <summary>
		/// This static function returns the localized version of a CriteriaType's name
		/// </summary>
		/// <param name="eType">The desired CriteriaType</param>
		/// <returns>The string for the type's localized name</returns>
		public static string TypeNameLocalized(CriteriaType eType)
		{
			return TypeName(eType, true);
		}
		
		/// <summary>
		/// This static function returns the English version of a CriteriaType's name
		/// </summary>
		/// <param name="eType">The desired CriteriaType</param>
		/// <returns>The string for the type's English name</returns>
		public static string TypeNameXML(CriteriaType eType)
		{
			return TypeName(eType, false);
		}

		private string OperatorName(FilterOperator eOperator, bool localized)
		{
			// None has no case and yields an empty string.
			string strRet = "";
			
			switch (eOperator)
			{
				// As in TypeName, the English text is what gets saved, so it has to stay stable.
				case FilterOperator.Contains:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.Contains : "Contains";
					break;
				case FilterOperator.EqualTo:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.EqualTo : "Equal to";
					break;
				case FilterOperator.NotEqualTo:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.NotEqualTo : "Not equal to";
					break;
				case FilterOperator.GreaterThan:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.GreaterThan : "Greater than";
					break;
				case FilterOperator.LessThan:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.LessThan : "Less than";
					break;
				case FilterOperator.StartsWith:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.StartsWith : "Starts with";
					break;
				case FilterOperator.SameDateAs:
					strRet = localized ? Galtarix.BatchFilter.Properties.Resources.SameDateAs : "Same date as";
					break;
			}
			
			return strRet;
		}

		/// <summary>
		/// This function retrieves a Localized string for a particular filter operator.
		/// </summary>
		/// <param name="eOperator">The desired operator</param>
		/// <returns>The localized string associated with the passed in operator</returns>
		private string OperatorNameLocalized(FilterOperator eOperator)
		{
			return OperatorName(eOperator, true);
		}
		
		/// <summary>
		/// This function retrieves an English (XML safe) string name for a particular filter operator.
		/// </summary>
		/// <param name="eOperator">The desired operator</param>
		/// <returns>The XML safe string associated with the passed in operator</returns>
		private string OperatorNameXML(FilterOperator eOperator)
		{
			return OperatorName(eOperator, false);
		}

		private string m_strValue = string.Empty;
		private string m_strBatchField = string.Empty;
		/// <summary>
		/// Starts empty rather than null, so a new BatchClass criteria returns an empty list and
		/// joins to an empty Value.
		/// </summary>
		private string[] m_strSelectedBatchClassNames = new string[0];

		/// <summary>
		/// This member contains this FilterCriteria's CriteriaType.
		/// </summary>
		private CriteriaType m_eType;
		
		/// <summary>
		/// This member contains this FilterCriteria's FilterOperator.
		/// </summary>
		private FilterOperator m_eOperator;
		
		/// <summary>
		/// This member contains this FilterCriteria's value.
		/// </summary>
		private int m_intValue;
	}
}
