/*
 * Represents a central site as a GUID with a display name and URL. Identity, hashing, equality and
 * the default ordering all use the GUID alone, so two sites with different names or URLs but the
 * same GUID are equal. A separate comparer orders sites by name. The implicit conversion from Guid
 * lets a bare GUID stand in wherever a site is compared, for example in List.Contains.
 */
using System;
using System.Collections.Generic;

namespace Galtarix.Acis.Admin
{
	internal sealed class CentralSite : IComparable<CentralSite>, IEquatable<CentralSite>
	{
		private Guid guid;
		private string name;
		private string url;

		public CentralSite(Guid guid)
			: this(guid, string.Empty, string.Empty)
		{
		}

		public CentralSite(Guid guid, string name, string url)
		{
			if (name==null)
				throw new ArgumentNullException("name");
			if (url==null)
				throw new ArgumentNullException("url");

			this.guid=guid;
			this.name=name;
			this.url=url;
		}

		public override bool Equals(object obj)
		{
			return Equals(obj as CentralSite);
		}

		public override int GetHashCode()
		{
			return guid.GetHashCode();
		}

		public static explicit operator Guid(CentralSite site)
		{
			return site.Guid;
		}

		/// <summary>
		/// The new site has an empty name and URL. That does not affect Equals, GetHashCode or
		/// CompareTo, because all three look only at the GUID.
		/// </summary>
		public static implicit operator CentralSite(Guid guid)
		{
			return new CentralSite(guid);
		}

		public Guid Guid
		{
			get
			{
				return guid;
			}
		}

		public string Name
		{
			get
			{
				return name;
			}
		}

		public string Url
		{
			get
			{
				return url;
			}
		}

		#region IComparable<CentralSite> Members

		/// <summary>
		/// other must not be null, because its guid field is read directly.
		/// </summary>
		public int CompareTo(CentralSite other)
		{
			return guid.CompareTo(other.guid);
		}

		#endregion

		#region IEquatable<CentralSite> Members

		public bool Equals(CentralSite other)
		{
			if (other==null)
				return false;
			return guid.Equals(other.guid);
		}

		#endregion

		private sealed class NameComparerImpl : IComparer<CentralSite>
		{
			#region IComparer<CentralSite> Members

			public int Compare(CentralSite x, CentralSite y)
			{
				// Make sure none of the items are null, nulls will sort to the end.
				if (null==x && null==y)
				{
					return 0;
				}
				if (null==x)
				{
					return -1;
				}
				if (null==y)
				{
					return 1;
				}
				// Names are never null because both constructors reject null. The result is a
				// plain culture-sensitive, case-sensitive name comparison.
				return string.Compare(x.name, y.name);
			}

			# endregion
		}

		public static IComparer<CentralSite> NameComparer
		{
			get
			{
				return nameComparer;
			}
		}

		private static readonly IComparer<CentralSite> nameComparer = new NameComparerImpl();

	}
}
