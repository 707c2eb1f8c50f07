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
		Elliptical,
		// The first commit's callers name these; each has its own value.
		Beam, Ellipsoidal, Profile, Rect, elliptical, rectangle,
	}
}
