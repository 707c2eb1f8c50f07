using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The visibility dialog of a view: which kinds of objects (<see cref="VisibleCategories"/>)
	/// and which foils (<see cref="VisibleFoils"/>) the view manager shows. The data are copies of
	/// the view manager's <see cref="Visibility"/>; <see cref="FinalizeUpdate"/> writes them back
	/// and builds the view again.
	/// </summary>
	public class ViewVisibilitySettings : CyDialogObject
	{
		/// <summary>
		/// The kinds of objects the view leaves out.
		/// </summary>
		[Serializable]
		public class CategoriesData : BaseProperties, ICyDialogPageProvider
		{
			private readonly TypeList excludedTypes = new TypeList();

			public CategoriesData()
				: base(typeof(BView), 0)
			{
			}

			public CategoriesData(CategoriesData source)
				: base(source)
			{
				this.excludedTypes.AddRange(source.excludedTypes);
			}

			protected CategoriesData(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
				this.excludedTypes = (TypeList)info.GetValue("ExcludedTypes", typeof(TypeList));
			}

			public TypeList ExcludedTypes
			{
				get { return this.excludedTypes; }
			}

			public override void CopyValuesTo(CyDialogData destination)
			{
				base.CopyValuesTo(destination);
				CategoriesData target = destination as CategoriesData;
				if (target != null && target != this)
				{
					target.excludedTypes.Clear();
					target.excludedTypes.AddRange(this.excludedTypes);
				}
			}

			public override object Clone()
			{
				return new CategoriesData(this);
			}

			/// <summary>
			/// The visibility page: the kinds of objects and the foils (<see cref="FoilsData"/>) the view shows.
			/// </summary>
			public bool AddDialogPages(CyDialogPageArgs args)
			{
				ViewVisibilityPage page = new ViewVisibilityPage();
				page.SetDataReference(this);
				page.Text = ResourceHelper.GetString("strViewVisibilityPage");
				if (args.ParentPageNode != null)
					args.ParentPageNode.PageNodes.Add(page);
				else
					args.PageContainer.PageNodes.Add(page);
				return true;
			}

			public override void GetObjectData(SerializationInfo info, StreamingContext context)
			{
				base.GetObjectData(info, context);
				info.AddValue("ExcludedTypes", this.excludedTypes);
			}
		}

		/// <summary>
		/// The foils whose objects the view leaves out.
		/// </summary>
		[Serializable]
		public class FoilsData : BaseProperties
		{
			[NonSerialized]
			private readonly BaseObjectCollList excludedFoils = new BaseObjectCollList();

			public FoilsData()
				: base(typeof(BView), 1)
			{
			}

			public FoilsData(FoilsData source)
				: base(source)
			{
				this.excludedFoils.AddRange(source.excludedFoils);
			}

			protected FoilsData(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
				this.excludedFoils = new BaseObjectCollList();
			}

			public BaseObjectCollList ExcludedFoils
			{
				get { return this.excludedFoils; }
			}

			public override void CopyValuesTo(CyDialogData destination)
			{
				base.CopyValuesTo(destination);
				FoilsData target = destination as FoilsData;
				if (target != null && target != this)
				{
					target.excludedFoils.Clear();
					target.excludedFoils.AddRange(this.excludedFoils);
				}
			}

			public override object Clone()
			{
				return new FoilsData(this);
			}
		}

		private readonly ViewMan viewMan;
		private readonly CategoriesData visibleCategories = new CategoriesData();
		private readonly FoilsData visibleFoils = new FoilsData();

		public ViewVisibilitySettings(ViewMan viewMan)
		{
			this.viewMan = viewMan;
			if (viewMan != null)
			{
				this.visibleCategories.ExcludedTypes.AddRange(viewMan.ViewVisibilities.ExcludedBaseObjectTypes);
				this.visibleFoils.ExcludedFoils.AddRange(viewMan.ViewVisibilities.ExcludedFoils);
			}
			this.dataObjects.Add(this.visibleCategories);
			this.dataObjects.Add(this.visibleFoils);
		}

		public CategoriesData VisibleCategories
		{
			get { return this.visibleCategories; }
		}

		public FoilsData VisibleFoils
		{
			get { return this.visibleFoils; }
		}

		/// <summary>
		/// Stops the view manager's updates before the visibility changes; true when it was
		/// running (to be handed to <see cref="FinalizeUpdate"/>).
		/// </summary>
		public override bool InitializeUpdate()
		{
			return this.viewMan != null && this.viewMan.Disable(true);
		}

		/// <summary>
		/// Gives the view manager the visibility of the dialog, builds its objects again and lets
		/// it update its views (when <paramref name="initializeResult"/> says it was running).
		/// </summary>
		public override void FinalizeUpdate(bool initializeResult)
		{
			if (this.viewMan == null)
			{
				return;
			}
			Visibility visibility = this.viewMan.ViewVisibilities;
			this.viewMan.RemoveAllObjects(false);
			visibility.ExcludedBaseObjectTypes.Clear();
			visibility.ExcludedBaseObjectTypes.AddRange(this.visibleCategories.ExcludedTypes);
			visibility.ExcludedFoils.Clear();
			visibility.ExcludedFoils.AddRange(this.visibleFoils.ExcludedFoils);
			this.viewMan.InsertAllObjects();
			if (initializeResult)
			{
				this.viewMan.Enable(true);
			}
			else
			{
				this.viewMan.UpdateAllViews(ViewUpdateReason.ViewSettings, null);
			}
		}
	}
}
