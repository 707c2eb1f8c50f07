/*
 * Visibility entry for chimney quantities: contact area, surface area, or volume through the
 * parameterless constructor. The area type is its only extra state. It is serialized under
 * "AreaType" and returned through Params for area entries. Each constructor rebuilds the type
 * lists that make floors, walls, ceilings, roofs, dormers and foundations transparent and hide
 * chimneys and mesh objects.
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
	public class ChimneyVisibility : QuantitiesVisibility
	{
		/// <summary>
		/// Matters only for area entries; the volume constructor leaves it at the enum's default
		/// value.
		/// </summary>
		private BaseChimney.AreaType m_AreaType;

		/// <summary>
		/// Area entries pass their area type as the single parameter; volume entries return null.
		/// </summary>
		public override object[] Params
		{
			get
			{
				switch (base.QuantitiesType)
				{
				case QuantitiesType.Area:
					return new object[]
					{
						this.m_AreaType
					};
				default:
					return null;
				}
			}
		}

		/// <summary>
		/// Contact and Surface each set a label and drawing flags. Contact draws in top and 3D
		/// views, and surface draws in sections and 3D views. Any other area type gets neither a
		/// label nor flags.
		/// </summary>
		public ChimneyVisibility(BaseChimney.AreaType areaType) : base(typeof(BaseChimney), (areaType != BaseChimney.AreaType.Contact) ? 1 : 0, 0, QuantitiesType.Area)
		{
			this.m_AreaType = areaType;
			if (areaType == BaseChimney.AreaType.Contact)
			{
				base.subTypeName = ResourceHelper.GetString("strContactArea");
				base.drawingFlags = (QuantitiesVisibility.DrawingFlags.DrawInTopViews | QuantitiesVisibility.DrawingFlags.DrawIn3DViews);
			}
			else if (areaType == BaseChimney.AreaType.Surface)
			{
				base.subTypeName = ResourceHelper.GetString("strSurfaceArea");
				base.drawingFlags = (QuantitiesVisibility.DrawingFlags.DrawInSections | QuantitiesVisibility.DrawingFlags.DrawIn3DViews);
			}
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		/// <summary>
		/// Volume entry; m_AreaType keeps its default, and Params returns null for it.
		/// </summary>
		public ChimneyVisibility() : base(typeof(BaseChimney), 2, 0, QuantitiesType.Volume)
		{
			base.subTypeName = ResourceHelper.GetString("strVolume");
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		public ChimneyVisibility(ChimneyVisibility source) : base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			this.m_AreaType = source.m_AreaType;
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		/// <summary>
		/// Reads the area type under the key that GetObjectData writes, after the base constructor
		/// has read its own fields.
		/// </summary>
		protected ChimneyVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.m_AreaType = (BaseChimney.AreaType)info.GetValue("AreaType", typeof(BaseChimney.AreaType));
			this.AddTransparentObjects();
			this.AddInvisibleObjects();
		}

		public override object Clone()
		{
			return new ChimneyVisibility(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("AreaType", this.m_AreaType);
		}

		private void AddTransparentObjects()
		{
			base.objectsToBeTransparent.Add(typeof(BaseFloor));
			base.objectsToBeTransparent.Add(typeof(BaseWall));
			base.objectsToBeTransparent.Add(typeof(BaseCeiling));
			base.objectsToBeTransparent.Add(typeof(BaseRoof));
			base.objectsToBeTransparent.Add(typeof(BaseRoofShape));
			base.objectsToBeTransparent.Add(typeof(BaseDormer));
			base.objectsToBeTransparent.Add(typeof(BaseDormerShape));
			base.objectsToBeTransparent.Add(typeof(BaseFoundation));
		}

		private void AddInvisibleObjects()
		{
			base.objectsToBeInvisible.Add(typeof(BaseChimney));
			base.objectsToBeInvisible.Add(typeof(BMeshObject));
		}
	}
}
