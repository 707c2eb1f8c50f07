using System;
using System.Collections.Generic;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Looks up materials by GUID; it adds no members to the dictionary it derives from.
	/// </summary>
	public class MaterialDictionary : Dictionary<Guid, IMaterial>
	{
	}
}
