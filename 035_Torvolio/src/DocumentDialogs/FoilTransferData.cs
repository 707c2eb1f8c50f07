/*
 * Holds the settings for a foil copy or transfer: object types and visibility subtypes to leave
 * out, view categories, whether a new foil is made and its name, the target and source foils, and
 * whether only selected objects are copied. Clone and the copy constructor both go through the
 * private CopyValuesTo. AddDialogPages binds this same instance to a FoilTransferSettingsPage, so
 * the page edits these values directly.
 */
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CyCore.Collections;
using Torvolio.DalbeNia.FoilTransfer;
using ResourceHelper = Torvolio.DalbeNia.ResourceHelper;

namespace DocumentDialogs
{
	class FoilTransferData : CyDialogData, ICyDialogDefaultsProvider, ICyDialogPageProvider
	{
		string _fName;
		TypeList _TypeList = new TypeList();
		VisibilitySubTypeList _SubTypeList=new VisibilitySubTypeList();
		Categories _Categories;
		BFoilAEC _targetFoil=null;
		bool _newFoil = true;
		bool _bActiveOnly = false;

		public FoilTransferData()
		{
			_Categories = new Categories();
			_TypeList = new TypeList();
			_SubTypeList=new VisibilitySubTypeList();
		}
		public FoilTransferData(FoilTransferData source)
		{
			// The field initializers have already created empty lists, which CopyValuesTo clears
			// and refills from source.
			source.CopyValuesTo(this);
		}

		public Categories Categories
		{
			get { 
				// An empty category set falls back to the application-wide categories, so callers
				// get Application.Categories until this instance holds at least one base object
				// category.
				if (_Categories.BaseObjectCategories.Count==0)
					return Application.Categories;
				else
					return _Categories; 
			}
			set { _Categories = value; }
		}

		public TypeList ExcludedTypes
		{
			get { return _TypeList; }
		}
		public VisibilitySubTypeList ExcludedSubTypes
		{
			get { return _SubTypeList; }
		}
		public bool NewFoil
		{
			get { return _newFoil; }
			set { _newFoil = value; }
		}
		public string FoilName
		{
			get { return _fName; }
			set { _fName = value; }
		}
		public BFoilAEC TargetFoil
		{
			get { return _targetFoil; }
			set { _targetFoil = value; }
		}
		public bool CopyOnlySelected
		{
			get { return _bActiveOnly; }
			set { _bActiveOnly = value; }
		}
		internal BFoilAEC SourceFoil
		{
			get;
			set;
		}


		public override void CopyValuesTo(CyDialogData destination)
		{
			FoilTransferData d = destination as FoilTransferData;
			if (d != null)
				CopyValuesTo(d);
		}
		private void CopyValuesTo(FoilTransferData destination)
		{
			if (destination == null)
				return;

			// The type list is refilled in place with the same entries. Each subtype below is
			// rebuilt through its copy constructor, so edits on the clone leave the source's
			// subtypes alone. Categories and foils are shared references.
			destination._TypeList.Clear();
			destination._TypeList.AddRange(_TypeList);

			destination._SubTypeList.Clear();
			foreach (VisibilitySubType sub in _SubTypeList)
			{
				destination._SubTypeList.Add(new VisibilitySubType(sub));
			}

			destination._Categories = _Categories;
			destination._newFoil = _newFoil;
			destination._fName = _fName;
			destination._targetFoil = _targetFoil;
			destination._bActiveOnly = _bActiveOnly;
			destination.SourceFoil = SourceFoil;
		}
		public override object Clone()
		{
			return new FoilTransferData(this);
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return false;
		}
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return false;
		}
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			FoilTransferSettingsPage copyPage = new FoilTransferSettingsPage();
			copyPage.ListImage = ResourceHelper.LoadBitmap("imgCopyFoil32");
			copyPage.TreeImage = ResourceHelper.LoadBitmap("imgCopyFoil32");
			copyPage.SetDataReference(this);
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(copyPage);
			else
				args.PageContainer.PageNodes.Add(copyPage);

			return true;
		}
	}
}
