using Torvolio.CaltaRa.Elements;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;

namespace Torvolio.CaltaRa.Elements.Support
{
	/// <summary>
	/// Cross-section shape of a support; Rectangular is the default zero value.
	/// </summary>
	public enum SupportType
	{
		Rectangular,
		Elliptical
	}
}
