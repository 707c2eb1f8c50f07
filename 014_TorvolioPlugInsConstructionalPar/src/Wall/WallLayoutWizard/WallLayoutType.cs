/*
 * Captures one wall's layer layout for the wall layout wizard: each layer's name, width and fill
 * style, plus the wall type, raw thickness, a cloned layout and a preview image. The copy
 * constructor and Clone give each copy its own lists, so editing one copy's lists leaves the
 * source's lists unchanged. The static and instance comparison methods test walls against each
 * other or against this snapshot. They compare wall type, overall thickness and per-layer widths
 * within 0.00001, and check layer counts before any per-index access.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Linq;
	using Torvolio.CaltaRa.Collections;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Layer;
	using Torvolio.CaltaRa.Elements.Wall;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Hatchures;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;

	public class WallLayoutType : ICloneable
	{
		private WallType wallType;
		private readonly List<string> layerNameList = new List<string>();
		private readonly List<double> layerThicknessList = new List<double>();
		private readonly List<HatchFillProperties> layerRepList = new List<HatchFillProperties>();
		private double thickness;
		/// <summary>
		/// Both locked-layer indexes start at -1 and change only through their properties; the copy
		/// constructor carries them over.
		/// </summary>
		private int lockedLayerIndex = -1;
		private int lockedLayerNewIndex = -1;
		private BaseLayoutProperties _layoutProps;
		public List<HatchFillProperties> LayerRepList
		{
			get { return this.layerRepList; }
		}

		/// <summary>
		/// The fill style for layer i is read from Materials[i] of the cloned layout, so that
		/// layout needs at least as many materials as layers. The preview is drawn from the wall's
		/// own layout.
		/// </summary>
		public WallLayoutType(BaseWall wall)
		{
			this.Walls = new BaseWallList { wall };

			for (int i = 0; i < wall.LayoutProps.Layers.Count; i++)
			{
				BaseLayer layer = wall.LayoutProps.Layers[i];
				this.layerNameList.Add(layer.Name);
				this.layerThicknessList.Add(layer.Width);
				// The clone, not the wall's layout, is what LayoutProps returns and what the fill
				// styles are read from.
				this._layoutProps = (BaseLayoutProperties)wall.LayoutProps.Clone();
				this.layerRepList.Add(((IMaterialInfo)this._layoutProps.Materials[i]).FillStyle);
			}

			this.wallType = wall.Props.WallType;
			this.thickness = wall.Thickness;
			this.LayerImage = wall.LayoutProps.CreatePreviewImage(100, 100, true, 512, 512);
		}

		/// <summary>
		/// The lists are rebuilt with List copy constructors, so adding or removing layers on the
		/// copy leaves the source's lists unchanged. The preview image is cloned only when the
		/// source has one.
		/// </summary>
		public WallLayoutType(WallLayoutType source)
		{
			this.wallType = source.wallType;
			this.thickness = source.thickness;
			this.layerNameList = new List<string>(source.layerNameList);
			this.layerThicknessList = new List<double>(source.layerThicknessList);
			this.layerRepList = new List<HatchFillProperties>(source.layerRepList);
			this.LayerImage = source.LayerImage == null ? null : (Image)source.LayerImage.Clone();
			this.lockedLayerIndex = source.lockedLayerIndex;
			this.lockedLayerNewIndex = source.LockedLayerNewIndex;
			this._layoutProps = new BaseLayoutProperties(source._layoutProps);
			this.Walls = new BaseWallList(source.Walls);
			this.AdjustmentType = source.AdjustmentType;
		}

		/// <summary>
		/// 이미지를 만들기 위해서 사용하는 레이아웃. 
		/// 이 레이아웃의 레이어 목록에 속하지 않는 레이어가 변경된 경우에는 반영되지 않기 때문에 주의가 필요하다.
		/// </summary>
		public BaseLayoutProperties LayoutProps
		{
			get
			{
				return this._layoutProps;
			}

			set
			{
				this._layoutProps = value;
			}
		}

		public WallType WallType
		{
			get { return this.wallType; }
			set { this.wallType = value; }
		}

		/// <summary>
		/// round를 이용해서 실제 반환도는 값의 길이는 델타가 조정된 상황에 따라서 길이 차이가 있을 수 있다.
		/// 따라서 화면에 보이는 두께 중심선을 기점으로 글로벌 기본 단위, 소수점 기본 자릿수로 반올림하여 사용.<para/>
		/// 표시용인 <see cref="DisplayThickness"/>와 전혀 다른 기준을 사용하므로 혼동에 주의
		/// </summary>
		public double Thickness
		{
			// Converts the raw value with the unit at index 1 of GlobalConfig.Units, then rounds
			// it to that unit's DecimalPlaces. For example, a converted 200.456 with 2 places
			// becomes 200.46. The setter stores its value without conversion, so reading back
			// after a set can give a different number.
			get
			{
				Unit defaultUnit = (Unit)GlobalConfig.Units[1].Clone();
				return Util.Round(defaultUnit.GetDefaultValue(this.thickness), defaultUnit.DefaultDescription.DecimalPlaces);
			}

			set
			{
				this.thickness = value;
			}
		}

		/// <summary>
		/// 표시 용도로만, 편집중 수치를 표시할 때 사용
		/// </summary>
		public double DisplayThickness
		{
			get
			{
				// Uses the same conversion as Thickness but skips the rounding.
				return ((Unit)GlobalConfig.Units[1].Clone()).GetDefaultValue(this.thickness);
			}
		}

		/// <summary>
		/// 레이어 이름은 미리보기에서 쓰는데 다른 용도로 쓸 수 없음
		/// </summary>
		public List<string> LayerNameList
		{
			get { return this.layerNameList; }
		}

		public List<double> LayerThicknessList
		{
			get { return this.layerThicknessList; }
		}

		public Image LayerImage { get; set; }

		public BaseWallList Walls { get; }

		public int LockedLayerIndex
		{
			get { return this.lockedLayerIndex; }
			set { this.lockedLayerIndex = value; }
		}

		public int LockedLayerNewIndex
		{
			get { return this.lockedLayerNewIndex; }
			set { this.lockedLayerNewIndex = value; }
		}

		public CenterlineAdjustmentType AdjustmentType { get; set; }

		/// <summary>
		/// A null on either side returns false. The checks run in order: wall type, thickness,
		/// layer count, then widths. A gap of up to 0.00001 still counts as equal, so 200.000005
		/// and 200 match. The count check must come first so the indexed lookups into otherWall
		/// stay in range.
		/// </summary>
		public static bool WallLayoutEquals(BaseWall wall, BaseWall otherWall)
		{
			if (wall == null || otherWall == null)
			{
				return false;
			}

			if (wall.Props.WallType != otherWall.Props.WallType)
			{
				return false;
			}

			if (Math.Abs(wall.Thickness - otherWall.Thickness) > 0.00001)
			{
				return false;
			}

			if (wall.LayoutProps.Layers.Count != otherWall.LayoutProps.Layers.Count)
			{
				return false;
			}

			if (((IEnumerable)wall.LayoutProps.Layers).Cast<BaseLayer>().Where((layer, i) => Math.Abs(layer.Width - otherWall.LayoutProps.Layers[i].Width) > 0.00001).Any())
			{
				return false;
			}

			if (!((IEnumerable)wall.LayoutProps.Layers).Cast<BaseLayer>().Where((layer, i) => layer.Name.Equals(otherWall.LayoutProps.Layers[i].Name, StringComparison.Ordinal)).Any())
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Walls are dereferenced without a null check, and wall type is not compared. With
		/// ignoreThickness set, both the overall thickness and the per-layer widths are skipped,
		/// leaving only the layer count and names.
		/// </summary>
		public static bool WallLayoutLayerSimilar(BaseWall wall, BaseWall otherWall, bool ignoreThickness = false)
		{
			if (!ignoreThickness && Math.Abs(wall.Thickness - otherWall.Thickness) > 0.00001)
			{
				return false;
			}

			if (wall.LayoutProps.Layers.Count != otherWall.LayoutProps.Layers.Count)
			{
				return false;
			}

			if (!ignoreThickness && ((IEnumerable)wall.LayoutProps.Layers).Cast<BaseLayer>().Where((layer, i) => Math.Abs(layer.Width - otherWall.LayoutProps.Layers[i].Width) > 0.00001).Any())
			{
				return false;
			}

			if (((IEnumerable)wall.LayoutProps.Layers).Cast<BaseLayer>().Where((layer, i) => layer.Name.Equals(otherWall.LayoutProps.Layers[i].Name, StringComparison.Ordinal)).Any())
			{
				return true;    //레이어 이름만 같으면 일치로 간주
			}

			return false;
		}

		/// <summary>
		/// Compares against the stored raw thickness, not the rounded Thickness property. Layers
		/// are taken from the kept LayoutProps, and names must match exactly at every index.
		/// </summary>
		public bool WallLayoutEquals(BaseWall wall)
		{
			if (this.wallType != wall.Props.WallType)
			{
				return false;
			}

			if (Math.Abs(this.thickness - wall.Thickness) > 0.00001)
			{
				return false;
			}

			if (this.LayoutProps.Layers.Count != wall.LayoutProps.Layers.Count)
			{
				return false;
			}

			if (((IEnumerable)this.LayoutProps.Layers).Cast<BaseLayer>().Where((layer, i) => Math.Abs(layer.Width - wall.LayoutProps.Layers[i].Width) > 0.00001).Any())
			{
				return false;
			}

			for (int i = 0; i < this.LayoutProps.Layers.Count; i++)
			{
				if (this.LayoutProps.Layers[i].Name != wall.LayoutProps.Layers[i].Name)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Delegates to the copy constructor.
		/// </summary>
		public object Clone()
		{
			return new WallLayoutType(this);
		}
	}
}
