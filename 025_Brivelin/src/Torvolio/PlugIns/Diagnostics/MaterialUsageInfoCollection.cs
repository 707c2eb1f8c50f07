using System;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// Ordered list of MaterialUsageInfo entries, one per material of the list it is built from.
	/// </summary>
	public class MaterialUsageInfoCollection : List<MaterialUsageInfo>
	{
		/// <summary>
		/// Starts every material with an empty user list; call FindUsers to fill them.
		/// </summary>
		public MaterialUsageInfoCollection(IMaterialList materials)
		{
			foreach (IMaterial material in materials)
			{
				Add(new MaterialUsageInfo(material));
			}
		}

		/// <summary>
		/// The entry of the material with this guid; null when none has it.
		/// </summary>
		public MaterialUsageInfo this[Guid materialGuid]
		{
			get
			{
				foreach (MaterialUsageInfo info in this)
				{
					if (info.Material.GUID == materialGuid)
						return info;
				}
				return null;
			}
		}

		/// <summary>
		/// Rescans all objects of the open documents once per material.
		/// </summary>
		public void FindUsers()
		{
			foreach (MaterialUsageInfo info in this)
			{
				info.FindUsers();
			}
		}
	}
}
