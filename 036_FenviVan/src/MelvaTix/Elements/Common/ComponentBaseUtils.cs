using System;

using FenviVan.MelvaTix.Tools;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Elements.Common
{
	/// <summary>
	/// Class providing utility methods for common component classes.
	/// </summary>
	public class ComponentBaseUtils
	{
		/// <summary>
		/// Finds all AECComponents in the children of element, where the BeamComponentElement had not set material manually.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="sysType"></param>
		/// <param name="searchUnderChildrens"></param>
		/// <returns></returns>
		public static BaseObjectCollList FindChildrenOnlyNotMaterialManuel(AECElement element, Type sysType, bool searchUnderChildrens)
		{
			// Used when a material change spreads to children: those with a hand-set material are
			// left out.
			return FindChildrenOnlyNotManuel(element, sysType, ComponentManuelFlags.material, searchUnderChildrens);
		}
		
		/// <summary>
		/// Finds all AECComponents in the children of element, which the BeamComponentElement had not geomety changed manually.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="sysType"></param>
		/// <param name="searchUnderChildrens"></param>
		/// <returns></returns>
		public static BaseObjectCollList FindChildrenOnlyNotGeometricManuel(AECElement element, Type sysType, bool searchUnderChildrens)
		{
			return FindChildrenOnlyNotManuel(element, sysType, ComponentManuelFlags.geometrical, searchUnderChildrens);
		}
		
		/// <summary>
		/// Finds all AECComponents in the children of element, which the BeamComponentElement had not the specified flags condition manually set.
		/// </summary>
		/// <param name="element">The AEC elment to search from.</param>
		/// <param name="sysType">The destinated system type</param>
		/// <param name="flag">The geometric manuel flag to check</param>
		/// <param name="searchUnderChildrens">Look for composite children of AEC children elements.</param>
		/// <returns>A collection of <see cref="IBaseObject"/> with the found elements proper.</returns>
		public static BaseObjectCollList FindChildrenOnlyNotManuel(AECElement element, Type sysType, ComponentManuelFlags flag, bool searchUnderChildrens)
		{
			// Any exception yields an empty list and a logged stack trace, so callers never see a
			// throw, only no matches.
			try
			{
				BaseObjectCollList collection = new BaseObjectCollList();
				foreach (IBaseObject currBaseObj1 in element.FindChildren(sysType, searchUnderChildrens))
				{
					BaseObject currBaseObj = (BaseObject)currBaseObj1;
					ComponentBaseProperties currComponent = null;
					// Only the first ComponentBaseProperties of the object decides; later ones are
					// ignored.
					foreach (BaseProperties prop in currBaseObj.Properties)
					{
						currComponent = prop as ComponentBaseProperties;
						if (currComponent != null)
						{
							break;
						}
					}
					
					// Objects without component properties count as not manual and are included.
					if (currComponent == null || !FlagSet.AnyFlagsSet(currComponent.ManuelStatus, (int)flag))
					{
						collection.Add(currBaseObj);
					}
				}
				return collection;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return new BaseObjectCollList();
			}
		}
	}
}
