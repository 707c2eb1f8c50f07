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
		// The callers name these; each has its own value.
		Beam, Profile, Rect,
		// 014 ConstructionalParts.Initialize.cs registers the elliptical support properties under elliptical, and the
		// elliptical support tool gives its supports that type: the supports read it as Elliptical.
		elliptical = Elliptical,
		// 014 ConstructionalParts.Initialize.cs registers the support properties under rectangle and SupportRectToolOnePoint.cs
		// finds them with subtype 0.
		rectangle = Rectangular,
		// SupportEllipticalToolOnePoint.cs looks up under Ellipsoidal the properties ConstructionalParts.Initialize.cs registers
		// under elliptical.
		Ellipsoidal = elliptical,
	}
}
