/*
 * Treats a strip foundation as a wall whose vertical level is kept relative to its story. The
 * constructor derives the Level property from the story height and the foundation height. After
 * each property apply, the element is moved vertically until its placement matches Level, and the
 * solid is rebuilt. Props and FoundationProps both return the same BaseStripFoundationProperties
 * object.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CySolid;
using Torvolio.CyGUI;

using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Foundation;

using Torvolio.CyCore.Grids;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// basic strip foundation, derived from wall object
	/// </summary>
	[Serializable]
	public class BaseStripFoundation : BaseWall
	{
		// canonical ctor 
		public BaseStripFoundation(Document doc, Torvolio.CaltaRa.Model.IAECModelNode parentNode, Torvolio.CyMath.Vector3 p1, Torvolio.CyMath.Vector3 p2,
			double ll, double ul, System.Collections.IList propsList)
			: base(doc, parentNode, p1, p2, ll, ul, propsList)
		{
			// Foundations are drawn with their own drawing priority rather than the wall priority.
			drawingPriority = AECManager.foundationDrawingPriority;

			// For example, a story height of 2.8 with a foundation height of 0.5 gives a level of
			// 2.3.
			BaseStripFoundationProperties props = Properties.GetTypedObject(typeof(BaseStripFoundationProperties)) as BaseStripFoundationProperties;
			// calc correct level for foundation objects (to y pos from story)
			if (props != null)
				props.Level = ParentStory.Height - props.Height;
		}

		// wall section ctor
		internal BaseStripFoundation(Vector3 p1, Vector3 p2, double ll, double ul, BaseWallProperties wallProps, BaseLayoutProperties layoutProps)
			: base(p1, p2, ll, ul, wallProps, layoutProps)
		{
		}

		// copy ctor
		public BaseStripFoundation(BaseStripFoundation source) : base(source) { }

		// deserialization ctor
		protected BaseStripFoundation(SerializationInfo info, StreamingContext context)
			: base(info, context) { }


		public override string ItemDescription
		{
			get
			{
				// Uses the unit at index 1 of the application settings. If that entry is null, the
				// description has no size suffix.
				Unit formatter = Torvolio.CyCore.Application.Settings.Unit.Units[1];
				if (formatter == null)
				{
					return base.ItemDescription;
				}

				else
				{
					// The result reads as the base description followed by "(thickness x height)",
					// both values formatted by that unit.
					return string.Format("{0} ({1} x {2})", base.ItemDescription,
						formatter.FormatValue(Thickness, false), formatter.FormatValue(Height, false));
				}
			}
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			BaseStripFoundationProperties props = Props as BaseStripFoundationProperties;
			if (props == null)
				return;

			// The current level is the translation's z minus the story level. For example, a z of
			// 3.0 at story level 0.5 gives 2.5, and a Level of 2.3 then moves the element by -0.2.
			double oldLevel = transformation.ExtractTranslate().z - ParentStory.Level;

			// Because the move passes false for createUndoEntry, no separate undo entry is
			// recorded for this correction.
			if (!Util.NearEqual(props.Level, oldLevel))
				Move(new Vector3(0, 0, (props.Level - oldLevel)), false);

			//all ok
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Clone assigns a fresh Guid, while CloneUndo below keeps the existing one.
		/// </summary>
		public override object Clone()
		{
			return new BaseStripFoundation(this) { objectGuid = Guid.NewGuid() };
		}

		public override object CloneUndo()
		{
			return new BaseStripFoundation(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.SingularForm:
					return Resources.Strings.strStripFoundationSingular;
				case TypeNameCase.PluralForm:
					return Resources.Strings.strStripFoundationPlural;
				case TypeNameCase.GenitiveForm:
					return Resources.Strings.strStripFoundationGenetive;
				default:
					return base.GetTypeName(nameCase);
			}

		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// Returns null without touching any dialog when no arguments are given.
			if (args == null) return null;

			args.PageDialog.Text = Resources.Strings.strStripFoundationSingular;

			IList result = AddDialogPages(args);

			// The dialog creates new data on apply, reuses existing defaults and shows no preview.
			args.PageDialog.DataEventHandling = PageEventHandlingType.CreateNew;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.UseExisting;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;

			return result;
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		/// <summary>
		/// callback on level changes from story level change or(!) layer changes
		/// </summary>
		/// <param name="story"></param>
		/// <param name="offset"></param>
		public override void OnNewStoryInserted(BStory story, double offset)
		{
			base.OnNewStoryInserted(story, offset);

		}

		/// <summary>
		/// Empty override: foil level changes neither move this element nor reach the base handler.
		/// </summary>
		public override void OnFoilLevelChanged(BStory story, double offset)
		{
		}

		#region public properties

		/// <summary>
		/// public property getter for base props
		/// </summary>
		public override BaseWallProperties Props
		{
			// Returns the foundation properties even though the declared type is
			// BaseWallProperties.
			get { return objectProps.GetTypedObject(typeof(BaseStripFoundationProperties), true) as BaseStripFoundationProperties; }
		}
		/// <summary>
		/// Exposes the same properties object for assignment, expanded as a struct under the
		/// "strCommonProps" resource string.
		/// </summary>
		[AssignablePropertyAttribute(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.StructExpand)]
		public BaseStripFoundationProperties FoundationProps
		{
			get { return objectProps.GetTypedObject(typeof(BaseStripFoundationProperties), true) as BaseStripFoundationProperties; }
		}

		#endregion
	}

}
