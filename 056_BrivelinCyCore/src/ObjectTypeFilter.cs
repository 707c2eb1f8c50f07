using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Picks the objects of one type out of a search: with <see cref="CheckBaseTypes"/> (the
	/// default) objects of the type and of the types derived from it, else of the type alone.
	/// </summary>
	public class ObjectTypeFilter
	{
		private readonly Type filterType;

		public ObjectTypeFilter(Type filterType)
		{
			this.filterType = filterType;
			this.CheckBaseTypes = true;
		}

		/// <summary>
		/// The type objects are picked by.
		/// </summary>
		public Type FilterType
		{
			get { return this.filterType; }
		}

		/// <summary>
		/// Whether objects of derived types (and of types implementing an interface type) match too.
		/// </summary>
		public bool CheckBaseTypes { get; set; }

		/// <summary>
		/// Whether the object passes the filter.
		/// </summary>
		public bool Matches(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			if (this.filterType == null)
			{
				return true;
			}
			return this.CheckBaseTypes ? this.filterType.IsInstanceOfType(obj) : obj.GetType() == this.filterType;
		}
	}
}
