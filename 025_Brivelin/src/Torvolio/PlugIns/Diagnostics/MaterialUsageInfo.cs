using System;
using System.Collections.Generic;
using System.Reflection;

using Torvolio.CyCore;
using Torvolio.CyVisu.Public;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// Holds one material and the base objects and properties found to use it, that is that hold it
	/// in one of their fields. The list stays empty until FindUsers runs.
	/// </summary>
	public class MaterialUsageInfo
	{
		private readonly IMaterial _material;
		private readonly List<MaterialUsageInfoEntry> _users = new List<MaterialUsageInfoEntry>();

		public MaterialUsageInfo(IMaterial material)
		{
			_material = material;
		}

		public IMaterial Material
		{
			get { return _material; }
		}

		public List<MaterialUsageInfoEntry> Users
		{
			get { return _users; }
		}

		/// <summary>
		/// Rebuilds the list from the objects of all open documents and their properties, so every
		/// call discards the earlier results. Compared by reference like the texture users.
		/// </summary>
		public void FindUsers()
		{
			_users.Clear();

			foreach (Document doc in Application.DocList)
			{
				foreach (IBaseObject foilObject in doc.DocumentGroup.BaseObjectList)
				{
					BFoil foil = foilObject as BFoil;
					if (foil == null)
						continue;

					foreach (IBaseObject child in foil.BaseObjectList)
					{
						BaseObject obj = child as BaseObject;
						if (obj == null)
							continue;

						if (HoldsMaterial(obj))
							_users.Add(new MaterialUsageInfoEntry(obj));

						if (obj.Properties == null)
							continue;
						foreach (BaseProperties props in obj.Properties)
						{
							if (props != null && HoldsMaterial(props))
								_users.Add(new MaterialUsageInfoEntry(props, false));
						}
					}
				}
			}
		}

		private bool HoldsMaterial(object holder)
		{
			for (Type type = holder.GetType(); type != null; type = type.BaseType)
			{
				foreach (FieldInfo field in type.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
				{
					if (typeof(IMaterial).IsAssignableFrom(field.FieldType) && ReferenceEquals(field.GetValue(holder), _material))
						return true;
				}
			}
			return false;
		}
	}
}
