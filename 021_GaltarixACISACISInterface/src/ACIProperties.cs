using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.Collections;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// String based collections class that can handle string types, numeric types, simple class types, other AC Property classes,
	/// and Byte array types.
	/// </summary>
	[Guid("F2B9F2C2-6A9D-4a0a-BF2D-61DB268DBEF5"),ClassInterface(ClassInterfaceType.None)]
	[Serializable]
	public class ACIProperties : RENLETEC.Strings.InsensitiveHash, IACIProperties, ISerializable, IDeserializationCallback
	// PUBLIC: version
	{
		private SerializationInfo m_oSerializationInfo;

		#region IACIProperties Implementation 

		/// <summary>
		/// Empty constructor
		/// </summary>
		public ACIProperties()
		{
		}


		/// <summary>
		/// Access the keys
		/// </summary>
		public ICollection Keys
			{ get { return this.InnerHashtable.Keys; }
		}


		/// <summary>
		/// Indexed property
		/// </summary>
		public override object this[string strKey]
		{ get { return Get(strKey); }
		}


		/// <summary>
		/// Return the key at the specified index or null if index is out of range.
		/// </summary>
		/// <param name="nIndex"></param>
		/// <returns></returns>
		public string GetKey (int nIndex)
		{ int nLoop = 0;
			// The position follows the hashtable's own enumeration order, not insertion order, and
			// each call walks from the start, so reading every index costs quadratic time.
			foreach (string str in this.InnerHashtable.Keys)
			{ if (nLoop == nIndex) return str;
				nLoop ++;
			}
			return null;
		}


		/// <summary>
		/// Return the value at the specified index or null if index is out of range.
		/// </summary>
		/// <param name="nIndex"></param>
		/// <returns></returns>
		public object GetValue (int nIndex)
		{ int nLoop = 0;
			// Uses the same Values enumeration order as the Keys enumeration in GetKey, so an
			// index gives a matching key and value while the table is unchanged.
			foreach (object o in this.InnerHashtable.Values)
			{ if (nLoop == nIndex) return o;
				nLoop ++;
			}
			return null;
		}


		/// <summary>
		/// Add a null value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		public void AddNull (string strKey)
		{
			// A key added with a null value still counts as present for ContainsKey and Count.
			Put(strKey, null);
		}


		/// <summary>
		/// Add a string value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="strValue"></param>
		public void AddString (string strKey, string strValue)
		{
			Put(strKey, strValue);
		}


		/// <summary>
		/// Add a Int32 value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="nValue"></param>
		public void AddInt32 (string strKey, int nValue)
		{
			Put(strKey, nValue);
		}


		/// <summary>
		/// Add a byte array to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="byValueArray"></param>
		public void AddByteArray (string strKey, byte[] byValueArray)
		{
			Put(strKey, byValueArray);
		}


		/// <summary>
		/// Add a DateTime value to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="dtmValue"></param>
		public void AddDateTime (string strKey, DateTime dtmValue)
		{
			Put(strKey, dtmValue);
		}


		/// <summary>
		/// Add an ACIS AC Properties class to the hashtable
		/// </summary>
		/// <param name="strKey"></param>
		/// <param name="oValue"></param>
		public void AddAciProperties(string strKey, IACIProperties oValue)
		{
			Put(strKey, oValue);
		}


		/// <summary>
		/// Count accessor
		/// </summary>
		public override int Count
		{ get { return base.Count; }
		}


		/// <summary>
		/// ICollection implementation
		/// </summary>
		public override void Clear()
		{
			base.Clear();
		}


		/// <summary>
		/// IDictionary implementation
		/// </summary>
		public override bool ContainsKey(string strKey)
		{ return base.ContainsKey(strKey);
		}


		/// <summary>
		/// IDictionary implementation
		/// </summary>
		public override void Remove(string strKey)
		{
			base.Remove(strKey);
		}

#endregion  // IACIProperties Implementation 

		#region ISerializable Implementation 
		
		/// <summary>
		/// Only the SerializationInfo is stored here; the entries are filled in later by
		/// OnDeserialization.
		/// </summary>
		protected ACIProperties(SerializationInfo oInfo, StreamingContext oContext)
		{
			m_oSerializationInfo = oInfo;
		}


		/// <summary>
		/// Entries are only rebuilt here, once deserialization is complete, because the hashtable
		/// is not usable inside the serialization constructor.
		/// </summary>
		void IDeserializationCallback.OnDeserialization (object oSender)
		{
			// Keys and Values are two parallel arrays written by GetObjectData; entry i of each
			// forms one pair.
			string[] strArray = (string[])m_oSerializationInfo.GetValue("Keys", new string[0].GetType());
			object[] oArray = (object[])m_oSerializationInfo.GetValue("Values", new object[0].GetType());

			for (int i = 0; i < strArray.GetLength(0); ++i)
				Put(strArray[i],oArray[i]);
		}


		public void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
		{
			// Keys and Values come from the same unchanged hashtable, so copying both gives arrays
			// in matching order.
			string[] strArray = new string[InnerHashtable.Count];
			InnerHashtable.Keys.CopyTo(strArray, 0);
			oInfo.AddValue("Keys", strArray);

			object[] oArray = new object[InnerHashtable.Count];
			InnerHashtable.Values.CopyTo(oArray, 0);
			oInfo.AddValue("Values", oArray);
		}

		#endregion  // ISerializable Implementation 
	}
}
