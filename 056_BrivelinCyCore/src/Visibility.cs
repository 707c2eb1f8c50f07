using System;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// What a view manager leaves out: whole foils, kinds of objects and sub types of kinds
	/// (<see cref="ViewMan.ViewVisibilities"/>). Everything not excluded is shown.
	/// </summary>
	[Serializable]
	public class Visibility
	{
		private readonly BaseObjectCollList excludedFoils = new BaseObjectCollList();
		private readonly TypeList excludedBaseObjectTypes = new TypeList();
		private readonly VisibilitySubTypeList excludedSubTypes = new VisibilitySubTypeList();

		public Visibility()
		{
			this.excludedFoils.IsUnique = true;
			this.excludedBaseObjectTypes.IsUnique = true;
		}

		/// <summary>
		/// The foils whose objects are not shown.
		/// </summary>
		public BaseObjectCollList ExcludedFoils
		{
			get { return this.excludedFoils; }
		}

		/// <summary>
		/// The kinds of objects not shown (a kind also hides the kinds derived from it).
		/// </summary>
		public TypeList ExcludedBaseObjectTypes
		{
			get { return this.excludedBaseObjectTypes; }
		}

		/// <summary>
		/// Per kind of object, which of its sub types are shown.
		/// </summary>
		public VisibilitySubTypeList ExcludedSubTypes
		{
			get { return this.excludedSubTypes; }
		}

		public void SetAllFoilsVisible()
		{
			this.excludedFoils.Clear();
		}

		/// <summary>
		/// Hides the objects of every foil of the document.
		/// </summary>
		public void SetNoFoilsVisible(Document document)
		{
			if (document == null)
			{
				return;
			}
			foreach (IBaseObject item in document.DocumentGroup.BaseObjectList)
			{
				BFoil foil = item as BFoil;
				if (foil != null)
				{
					SetFoilInvisible(foil);
				}
			}
		}

		public void SetFoilVisible(BFoil foil)
		{
			if (foil != null && this.excludedFoils.Contains(foil))
			{
				this.excludedFoils.Remove(foil);
			}
		}

		public void SetFoilInvisible(BFoil foil)
		{
			if (foil != null && !this.excludedFoils.Contains(foil))
			{
				this.excludedFoils.Add(foil);
			}
		}

		public bool IsFoilVisible(BFoil foil)
		{
			return foil == null || !this.excludedFoils.Contains(foil);
		}

		public void SetAllTypesVisible()
		{
			this.excludedBaseObjectTypes.Clear();
		}

		/// <summary>
		/// Hides every kind of object registered with the application.
		/// </summary>
		public void SetNoTypesVisible()
		{
			foreach (StringObjectPair category in Application.CategoryDict)
			{
				TypeStringDictionary types = category.Value as TypeStringDictionary;
				if (types == null)
				{
					continue;
				}
				foreach (TypeStringPair type in types)
				{
					SetBaseObjectTypeInvisible(type.Key);
				}
			}
		}

		public void SetBaseObjectTypeVisible(Type baseObjectType)
		{
			if (baseObjectType != null && this.excludedBaseObjectTypes.Contains(baseObjectType))
			{
				this.excludedBaseObjectTypes.Remove(baseObjectType);
			}
		}

		public void SetBaseObjectTypeInvisible(Type baseObjectType)
		{
			if (baseObjectType != null && !this.excludedBaseObjectTypes.Contains(baseObjectType))
			{
				this.excludedBaseObjectTypes.Add(baseObjectType);
			}
		}

		public bool IsBaseObjectTypeVisible(Type baseObjectType)
		{
			if (baseObjectType == null)
			{
				return true;
			}
			foreach (Type excluded in this.excludedBaseObjectTypes)
			{
				if (excluded == baseObjectType || baseObjectType.IsSubclassOf(excluded))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Whether the sub type of the object is shown; a kind without sub type settings shows all.
		/// </summary>
		public bool IsObjectSubTypeVisible(BaseObject baseObject, int subTypeIndex)
		{
			if (baseObject == null)
			{
				return true;
			}
			VisibilitySubType subType = this.excludedSubTypes.GetVisibilitySubType(baseObject.GetType());
			if (subType == null || subTypeIndex < 0 || subTypeIndex >= subType.Flags.Length)
			{
				return true;
			}
			return subType.Flags[subTypeIndex];
		}

		/// <summary>
		/// Whether the object shows: its foil and its kind are not excluded.
		/// </summary>
		public bool IsObjectVisible(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				return false;
			}
			return IsFoilVisible(baseObject.Foil) && IsBaseObjectTypeVisible(baseObject.GetType());
		}

		/// <summary>
		/// Takes over the exclusions of the source.
		/// </summary>
		public void CopyVisibleFlagsFrom(Visibility source)
		{
			if (source == null || source == this)
			{
				return;
			}
			this.excludedFoils.Clear();
			this.excludedFoils.AddRange(source.excludedFoils);
			this.excludedBaseObjectTypes.Clear();
			this.excludedBaseObjectTypes.AddRange(source.excludedBaseObjectTypes);
			this.excludedSubTypes.Clear();
			foreach (VisibilitySubType subType in source.excludedSubTypes)
			{
				this.excludedSubTypes.Add(new VisibilitySubType(subType));
			}
		}
	}
}
