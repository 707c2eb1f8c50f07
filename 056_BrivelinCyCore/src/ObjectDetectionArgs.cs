using System;
using System.Collections.Generic;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// What a search for objects under the cursor looks for: the kinds of objects (none given:
	/// all), the foil they must lie on (null: any), the hit radius and whether only the nearest
	/// is wanted; and what it found: the hit position and the scene nodes picked.
	/// </summary>
	public class ObjectDetectionArgs
	{
		/// <summary>
		/// The hit radius in pixels that <see cref="UpdateHitRadius"/> turns into view units.
		/// </summary>
		public const int HitRadiusPixels = 4;

		private readonly TypeList includeTypes;
		private readonly TypeList ignoreTypes = new TypeList();
		private readonly BaseObjectCollList includeFoils = new BaseObjectCollList();
		private readonly Vector3 hitPosition;
		private readonly List<ISceneNode> pickedNodes;

		public ObjectDetectionArgs()
			: this((TypeList)null)
		{
		}

		public ObjectDetectionArgs(TypeList includeTypes)
		{
			this.includeTypes = includeTypes != null ? new TypeList(includeTypes) : new TypeList();
			this.hitPosition = new Vector3();
			this.pickedNodes = new List<ISceneNode>();
			this.HitRadius = HitRadiusPixels;
			this.CheckBaseTypes = true;
		}

		/// <summary>
		/// The kinds of objects searched for (a kind includes its subclasses); empty for all kinds.
		/// </summary>
		public TypeList IncludeTypes
		{
			get { return this.includeTypes; }
		}

		/// <summary>
		/// Kinds of objects the search never hits (a kind includes its subclasses).
		/// </summary>
		public TypeList IgnoreTypes
		{
			get { return this.ignoreTypes; }
		}

		/// <summary>
		/// The foils the objects must lie on (besides <see cref="ActiveFoil"/>); empty for any foil.
		/// </summary>
		public BaseObjectCollList IncludeFoils
		{
			get { return this.includeFoils; }
		}

		/// <summary>
		/// Whether objects of kinds derived from the <see cref="IncludeTypes"/> match too (the
		/// default); false: only objects of exactly those kinds.
		/// </summary>
		public bool CheckBaseTypes { get; set; }

		/// <summary>
		/// Empties the kinds searched for and ignored, the foils and the picked nodes.
		/// </summary>
		public void Reset()
		{
			this.includeTypes.Clear();
			this.ignoreTypes.Clear();
			this.includeFoils.Clear();
			this.pickedNodes.Clear();
		}

		/// <summary>
		/// The foil the objects must lie on; null for any foil.
		/// </summary>
		public BFoil ActiveFoil { get; set; }

		public double HitRadius { get; set; }

		public bool FindNearest { get; set; }

		/// <summary>
		/// A scene node the search does not hit (the object a tool is dragging); null for none.
		/// </summary>
		public ISceneNode IgnoreNode { get; set; }

		/// <summary>
		/// The world point where the first accepted object was hit.
		/// </summary>
		public Vector3 HitPosition
		{
			get { return this.hitPosition; }
		}

		public List<ISceneNode> PickedNodes
		{
			get { return this.pickedNodes; }
		}

		/// <summary>
		/// Whether the object is one searched for: on the foil (when one is given; objects that
		/// belong to the view itself, drawn only there, are always on hand) and of one of the kinds
		/// (when any are given).
		/// </summary>
		public bool Matches(IBaseObject baseObject)
		{
			if (baseObject == null)
			{
				return false;
			}

			BaseObject viewObject = baseObject as BaseObject;
			if (this.ActiveFoil != null && baseObject.Foil != this.ActiveFoil && (viewObject == null || !viewObject.IsViewSpecific))
			{
				return false;
			}

			if (this.includeFoils.Count > 0 && !this.includeFoils.Contains(baseObject.Foil))
			{
				return false;
			}

			Type objectType = baseObject.GetType();
			foreach (Type type in this.ignoreTypes)
			{
				if (type != null && type.IsAssignableFrom(objectType))
				{
					return false;
				}
			}

			if (this.includeTypes.Count == 0)
			{
				return true;
			}

			foreach (Type type in this.includeTypes)
			{
				if (type != null && (this.CheckBaseTypes ? type.IsAssignableFrom(objectType) : type == objectType))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Sets the hit radius to <see cref="HitRadiusPixels"/> pixels in the view map's units.
		/// </summary>
		public void UpdateHitRadius(IViewMap viewMap)
		{
			if (viewMap == null)
			{
				return;
			}

			Vector3 p0 = viewMap.DCtoWC(new System.Drawing.Point(0, 0));
			Vector3 p1 = viewMap.DCtoWC(new System.Drawing.Point(HitRadiusPixels, 0));
			if (p0 != null && p1 != null)
			{
				this.HitRadius = p0.GetDistanceTo(p1);
			}
		}
	}
}
