using System;
using System.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of selecting objects: the colour of selected objects, the pick radius in pixels, the kinds of objects that can be picked and how a frame selects.
	/// </summary>
	public class SelectionSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private Color selectionColor = Color.Red;
		private int selectionRadius = 4;
		private FrameSelectionType frameSelection = FrameSelectionType.InsideFrame;
		private TypeList selectableObjectsList = new TypeList();

		public SelectionSettings() : base()
		{
		}

		public SelectionSettings(SelectionSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// The colour selected objects are drawn in.
		/// </summary>
		public Color SelectionColor
		{
			get { return this.selectionColor; }
			set { this.selectionColor = value; }
		}

		/// <summary>
		/// The radius around the cursor in which objects are picked (pixels).
		/// </summary>
		public int SelectionRadius
		{
			get { return this.selectionRadius; }
			set { this.selectionRadius = value; }
		}

		/// <summary>
		/// Whether a frame selects the objects inside it or also those it touches.
		/// </summary>
		public FrameSelectionType FrameSelection
		{
			get { return this.frameSelection; }
			set { this.frameSelection = value; }
		}

		/// <summary>
		/// The kinds of objects that can be picked; empty for all.
		/// </summary>
		public TypeList SelectableObjectsList
		{
			get { return this.selectableObjectsList; }
		}

		/// <summary>
		/// How a selection frame selects.
		/// </summary>
		public enum FrameSelectionType
		{
			InsideFrame,
			HitByFrame
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			SelectionSettings target = destination as SelectionSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.selectionColor = this.selectionColor;
			target.selectionRadius = this.selectionRadius;
			target.frameSelection = this.frameSelection;
			target.selectableObjectsList = new TypeList(this.selectableObjectsList);
		}

		/// <summary>
		/// Reads the values from the configuration; false when nothing was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			this.selectionRadius = category.GetValue("SelectionRadius", this.selectionRadius);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			category.SetValue("SelectionRadius", this.selectionRadius);
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new SelectionSettings(this);
		}
	}
}
