using System;
using System.Runtime.InteropServices;
using System.Collections;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// String based collections class that can handle string types, numeric types, simple class types, other AC Property classes,
	/// and Byte array types.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsDual),Guid("FCA428D8-5DAB-4509-BD90-BA9D0F5D3F26")]
	public interface IACIProperties
	// PUBLIC: version
	{
		/// <summary>
		/// Access the keys
		/// </summary>
		ICollection Keys
		{ get; }

		/// <summary>
		/// Indexed property
		/// </summary>
		/// <param name="strKey"></param>
		/// <returns></returns>
		object this[string strKey]
		{ get;  }

		/// <summary>
		/// Return the key at the specified index or null if index is out of range.
		/// </summary>
		/// <param name="nIndex"></param>
		/// <returns></returns>
		string GetKey (int nIndex);

		/// <summary>
		/// Return the value at the specified index or null if index is out of range.
		/// </summary>
		/// <param name="nIndex"></param>
		/// <returns></returns>
		object GetValue (int nIndex);

		/// <summary>
		/// Add a null value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		void AddNull (string strKey);

		/// <summary>
		/// Add a string value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="strValue"></param>
		void AddString (string strKey, string strValue);

		/// <summary>
		/// Add a Int32 value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="nValue"></param>
		void AddInt32 (string strKey, int nValue);

		/// <summary>
		/// Add a byte array to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="byValueArray"></param>
		void AddByteArray (string strKey, byte[] byValueArray);

		/// <summary>
		/// Add a DateTime value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="dtmValue"></param>
		void AddDateTime (string strKey, DateTime dtmValue);

		/// <summary>
		/// Add an ACIS AC Properties class to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="oValue"></param>
		void AddAciProperties(string strKey, IACIProperties oValue);

		/// <summary>
		/// Count accessor
		/// </summary>
		int Count
		{ get; }

		/// <summary>
		/// ICollection implementation
		/// </summary>
		void Clear();

		/// <summary>
		/// IDictionary implementation
		/// </summary>
		bool ContainsKey(string strKey);

		/// <summary>
		/// IDictionary implementation
		/// </summary>
		void Remove(string strKey);
	}
}
