using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of a <see cref="ParameterObject"/>: a copy of a parameter of the construction,
	///		edited on the <see cref="ParameterPropertiesPage"/>. The sub type tells a raster parameter (0)
	///		from a frame parameter (1).
	/// </summary>
	[Serializable]
	public class ParameterProperties : ConstructionPartProperties<Parameter>, ICyDialogPageProvider
	{
		public ParameterProperties(Parameter parameter)
			: base(typeof(ParameterObject), (parameter is ParameterFrame) ? 1 : 0, parameter)
		{
		}

		public ParameterProperties(ParameterProperties source) : base(source)
		{
		}

		protected ParameterProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public Parameter Parameter
		{
			get { return this.part; }
		}

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);
			ParameterPropertiesPage page = new ParameterPropertiesPage();
			page.SetDataReference(this);
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);
			FireAddedDialogPages(eventArgs);
			return true;
		}
	}
}
