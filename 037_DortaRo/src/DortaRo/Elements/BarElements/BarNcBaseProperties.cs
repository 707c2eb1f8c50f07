using System;
using System.Runtime.Serialization;
using Torvolio.CyNcStruct;
using FenviVan.MelvaTix.Elements.Beams;

namespace DortaRo.Elements.BarElements
{
	/// <summary>
	/// Dialog data of the NC bar elements (BarNcBaseElement): the node tree (Bough), cross section,
	/// axis posture and manual flags, as the NC node element properties hold them.
	/// </summary>
	[Serializable]
	public abstract class BarNcBaseProperties : AECNcNodeElementProperties
	{
		public BarNcBaseProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
			: base(baseObjectType, subType, createDefaultMaterials)
		{
		}

		public BarNcBaseProperties(BarNcBaseProperties source)
			: base(source)
		{
		}

		public BarNcBaseProperties(BarNcBaseProperties source, NcNode ncNode)
			: base(source, ncNode)
		{
		}

		protected BarNcBaseProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
