using System;
using Torvolio.CyCore;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// The registered default properties objects (<see cref="Application.BaseProps"/>): for each
	/// kind of base object (type and sub type) the properties new objects of that kind get.
	/// </summary>
	[Serializable]
	public class BasePropertiesCollection : BasePropertiesCollList
	{
		public BasePropertiesCollection()
		{
		}

		/// <summary>
		/// The first registered properties of the kind; null when none is registered.
		/// </summary>
		public BaseProperties FindBaseProperties(Type baseObjectType, int subType)
		{
			foreach (BaseProperties props in this)
			{
				if (props != null && props.BaseObjectType == baseObjectType && props.SubType == subType)
				{
					return props;
				}
			}
			return null;
		}

		/// <summary>
		/// The registered properties of the kind that are of the given properties type; null when none is.
		/// </summary>
		public BaseProperties FindBaseProperties(Type baseObjectType, int subType, Type propertiesType)
		{
			foreach (BaseProperties props in this)
			{
				if (props != null && props.BaseObjectType == baseObjectType && props.SubType == subType && props.GetType() == propertiesType)
				{
					return props;
				}
			}
			return null;
		}

		/// <summary>
		/// All registered properties of the kind, in the order they were registered.
		/// </summary>
		public BasePropertiesCollList FindBasePropertiesList(Type baseObjectType, int subType)
		{
			BasePropertiesCollList list = new BasePropertiesCollList();
			foreach (BaseProperties props in this)
			{
				if (props != null && props.BaseObjectType == baseObjectType && props.SubType == subType)
				{
					list.Add(props);
				}
			}
			return list;
		}

		/// <summary>
		/// All registered properties of the base object type, of every sub type (a hole's list holds its wall
		/// and its ceiling properties; the object takes those of its own sub type).
		/// </summary>
		public BasePropertiesCollList FindBasePropertiesList(Type baseObjectType)
		{
			BasePropertiesCollList list = new BasePropertiesCollList();
			foreach (BaseProperties props in this)
			{
				if (props != null && props.BaseObjectType == baseObjectType)
				{
					list.Add(props);
				}
			}
			return list;
		}
	}
}
