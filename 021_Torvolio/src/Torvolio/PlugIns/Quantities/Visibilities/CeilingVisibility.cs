/*
 * Visibility entry for ceiling quantities, either area or volume. It lists supports, walls,
 * chimneys, roofs and dormers as types to draw transparent, and floors, ceilings and mesh objects
 * as types to hide. Every constructor, including the copy and deserialization ones, rebuilds both
 * type lists.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	[Serializable]
	public class CeilingVisibility : QuantitiesVisibility
	{
		/// <summary>
		/// Area entries return a one-element array holding null; every other quantity type returns
		/// null.
		/// </summary>
		public override object[] Params
		{
			get
			{
				switch (base.QuantitiesType)
				{
				case QuantitiesType.Area:
					return new object[1];
				default:
					return null;
				}
			}
		}

		/// <summary>
		/// Volume gets the volume label and no drawing flags here. Any other type is treated as
		/// area and draws in top views and 3D views.
		/// </summary>
		public CeilingVisibility(QuantitiesType type) : base(typeof(BaseCeiling), 1, 0, type)
		{
			if (type == QuantitiesType.Volume)
			{
				base.subTypeName = ResourceHelper.GetString("strVolume");
			}
			else
			{
				base.subTypeName = ResourceHelper.GetString("strArea");
				base.drawingFlags = (QuantitiesVisibility.DrawingFlags.DrawInTopViews | QuantitiesVisibility.DrawingFlags.DrawIn3DViews);
			}
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		public CeilingVisibility(CeilingVisibility source) : base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		/// <summary>
		/// This class stores no fields of its own, so only the type lists need rebuilding.
		/// </summary>
		protected CeilingVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		public override object Clone()
		{
			return new CeilingVisibility(this);
		}

		private void AddTransparentObjects()
		{
			base.objectsToBeTransparent.Add(typeof(BaseSupport));
			base.objectsToBeTransparent.Add(typeof(BaseWall));
			base.objectsToBeTransparent.Add(typeof(BaseChimney));
			base.objectsToBeTransparent.Add(typeof(BaseRoof));
			base.objectsToBeTransparent.Add(typeof(BaseRoofShape));
			base.objectsToBeTransparent.Add(typeof(BaseDormer));
			base.objectsToBeTransparent.Add(typeof(BaseDormerShape));
		}

		private void AddInvisibleObjects()
		{
			base.objectsToBeInvisible.Add(typeof(BaseFloor));
			base.objectsToBeInvisible.Add(typeof(BaseCeiling));
			base.objectsToBeInvisible.Add(typeof(BMeshObject));
		}
	}
}
