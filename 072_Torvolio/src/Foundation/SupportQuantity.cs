/*
 * Computes and reports a support's width, depth, height, outline length, lateral area, volume and
 * cross-sectional area. GetQuantities reads the support, stores these in inherited fields and
 * supportType, and emits display lines. CreateElementInfo then writes the stored values as one
 * export row, so it reflects whichever element GetQuantities handled last.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
	/// <summary>
	/// Defines a Support-quantity element
	/// </summary>
	class SupportQuantity : QuantityElement, IQuantityNode
	{
		/// <summary>
		/// Both are set by GetQuantities; supportType is also exported by CreateElementInfo, while
		/// crosssectionArea is only displayed.
		/// </summary>
		string supportType;
		double crosssectionArea;

		/// <summary>
		/// Constructor
		/// </summary>
		public SupportQuantity()
			: base(typeof(BaseSupport), typeof(BStory))
		{
			name = Torvolio.CaltaRa.ResourceHelper.GetString("strSupportSingular");
		}

		/// <summary>
		/// Label for the area in the view
		/// </summary>
		public override string AreaExpression
		{
			get
			{
				return ResourceHelper.GetString("strLateralArea");
			}
		}

		/// <summary>
		/// Label for the length in the view
		/// </summary>
		public override string LengthExpression
		{
			get
			{
				return ResourceHelper.GetString("strOutline");
			}
		}

		/// <summary>
		/// Method to get the quantities of the support
		/// </summary>
		/// <param name="element">the support</param>
		public override void GetQuantities(IBaseObject element)
		{
			// Non-support elements are ignored and leave earlier values in place.
			BaseSupport support = element as BaseSupport;
			if (support == null)
			{
				return;
			}

			base.GetQuantities(element);
			supportType = support.ItemDescription;
			width = support.Width;
			depth = support.Depth;
			height = support.Height;
			length = support.GetLength();

			AppendElementInfo(ResourceHelper.GetString("strIdentifier"), name);
			AppendElementInfo(ResourceHelper.GetString("strSupportType"), supportType);
			AppendElementInfo(ResourceHelper.GetString("strWidth"), CreateUnitFromValue(width, UnitType.utLength, AddUnit));
			AppendElementInfo(ResourceHelper.GetString("strDepth"), CreateUnitFromValue(depth, UnitType.utLength, AddUnit));
			AppendElementInfo(ResourceHelper.GetString("strHeight"), CreateUnitFromValue(height, UnitType.utLength, AddUnit));

			// Lateral area comes from the support-type area result and is 0 when no result exists.
			var areaResult = support.GetAreaResult(BaseSupport.SupportAreaType.Support);
			area = 0.0;
			if (areaResult != null)
				area = areaResult.Area;

			// Right now, other supports than those with "profile type" are implemented badly.
			if (support.SupportProps.SupportType == Torvolio.CaltaRa.Elements.Support.SupportType.Profile)
			{
				// Profile supports take volume and formula from IVolumeProvider; if the element
				// does not implement it, volume keeps the value it already had. Other types use
				// the box volume width × depth × height, for example 0.3 × 0.3 × 2.5 = 0.225.
				var volumeProvider = element as IVolumeProvider;
				if (volumeProvider != null)
				{
					volume = volumeProvider.GetVolume();

					var volumeResult = volumeProvider.GetVolumeResult();
					if (volumeResult != null)
					{
						volumeFormula = volumeResult.Formula;
					}
				}
			}
			else
				volume = width * depth * height;

			// Cross-section is derived back from volume, for example 0.225 / 2.5 = 0.09; with zero
			// height the double division gives NaN or infinity instead of throwing. It is then
			// passed as raw text with a unit type rather than through CreateUnitFromValue.
			crosssectionArea = volume / height;
			AppendElementInfo(ResourceHelper.GetString("strCrossSectArea"), crosssectionArea.ToString(), UnitType.utAreaOrDimension);
			AppendElementInfo(ResourceHelper.GetString("strVolume"), CreateUnitFromValue(volume, UnitType.utVolume, AddUnit));
			AppendElementInfo(ResourceHelper.GetString("strOutline"), CreateUnitFromValue(length, UnitType.utLength, AddUnit));
			AppendElementInfo(ResourceHelper.GetString("strLateralArea"), CreateUnitFromValue(area, UnitType.utAreaOrDimension, AddUnit));
		}

		/// <summary>
		/// Method create element info for the detaillist
		/// </summary>
		/// <param name="detInfList">the list of detail infos</param>
		public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
		{
			// Column order: type name, name, support type, width, depth, height, lateral area,
			// volume; there is no length or layer column.
			var baseInformation = new AnyBaseInformation();
			baseInformation.FeatureList.Add(base.Type.Name);
			baseInformation.FeatureList.Add(name);
			baseInformation.FeatureList.Add(supportType);
			baseInformation.FeatureList.Add(CreateUnitFromValue(width, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(depth, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(height, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(area, UnitType.utAreaOrDimension, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(volume, UnitType.utVolume, AddUnit));
			detInfList.Add(baseInformation);
		}
	}
}
