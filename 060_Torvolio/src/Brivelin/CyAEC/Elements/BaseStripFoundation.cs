/*
 * A strip foundation modelled as a wall whose properties are BaseStripFoundationProperties. Its
 * vertical placement is kept in the properties' Level, measured from the parent story's level. The
 * creating constructor derives Level from the story height, and OnAppliedData moves the element
 * until its actual height matches Level before rebuilding the solid. It ignores foil and story
 * level or height changes, and its description shows thickness and height.
 */
using Brivelin.CyAEC.Model;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using System;
using System.Collections;
using System.Runtime.Serialization;

namespace Brivelin.CyAEC.Elements
{
	[Serializable]
	public class BaseStripFoundation : BaseWall
	{
		public BaseStripFoundation(Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul, IList propsList)
			: base(doc, parentNode, p1, p2, ll, ul, propsList)
		{
			// The new foundation's top is set flush with the story height: a story height of 2.8
			// and a foundation height of 0.5 give Level 2.3.
			Foundation.BaseStripFoundationProperties baseStripFoundationProperties = base.Properties.GetTypedObject(typeof(Foundation.BaseStripFoundationProperties)) as Foundation.BaseStripFoundationProperties;
			if (baseStripFoundationProperties != null)
			{
				baseStripFoundationProperties.Level = ParentStory.Height - baseStripFoundationProperties.Height;
			}
		}

		internal BaseStripFoundation(Vector3 p1, Vector3 p2, double ll, double ul, Wall.BaseWallProperties props, Layer.BaseLayoutProperties layoutProps)
			: base(p1, p2, ll, ul, props, layoutProps)
		{
		}

		public BaseStripFoundation(BaseStripFoundation source)
			: base(source)
		{
		}

		protected BaseStripFoundation(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override string ItemDescription
		{
			get
			{
				// Uses the unit at index 1 of the application's unit settings; if there is none,
				// the plain base description is returned.
				Unit unit = Brivelin.CyCore.Application.Settings.Unit.Units[1];
				if (unit != null)
				{
					double value = Thickness;
					double value2 = Height;
					return string.Format("{0} ({1} x {2})", base.ItemDescription, unit.FormatValue(value, false), unit.FormatValue(value2, false));
				}
				return base.ItemDescription;
			}
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			Foundation.BaseStripFoundationProperties baseStripFoundationProperties = Props as Foundation.BaseStripFoundationProperties;
			if (baseStripFoundationProperties == null)
			{
				return;
			}
			// num is the element's current height above its story level: story level 1.0 and
			// translation z 1.2 give 0.2, and with Level 0.5 the element is moved up by 0.3.
			double num = transformation.ExtractTranslate().z - ParentStory.Level;
			double level = baseStripFoundationProperties.Level;
			if (!Brivelin.CyMath.Util.NearEqual(level, num))
			{
				((BaseObject)this).Move(new Vector3(0.0, 0.0, level - num), showDialog: false);
			}
			// The solid is rebuilt after every applied change, whether or not a move happened.
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Clone assigns a new GUID to the copy; CloneUndo leaves whatever the copy constructor
		/// sets.
		/// </summary>
		public override object Clone()
		{
			return new BaseStripFoundation(this)
			{
				objectGuid = Guid.NewGuid()
			};
		}

		public override object CloneUndo()
		{
			return new BaseStripFoundation(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
			case TypeNameCase.Singular:
				return Brivelin.CyAEC.Resources.Strings.strStripFoundationSingular;
			case TypeNameCase.Plural:
				return Brivelin.CyAEC.Resources.Strings.strStripFoundationPlural;
			case TypeNameCase.Genetive:
				return Brivelin.CyAEC.Resources.Strings.strStripFoundationGenetive;
			default:
				return base.GetTypeName(nameCase);
			}
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return null;
			}
			args.PageDialog.Text = Brivelin.CyAEC.Resources.Strings.strStripFoundationSingular;
			IList result = AddDialogPages(args);
			// Data changes apply to the active selection, defaults apply to the selection or to
			// the defaults, and no preview is handled.
			args.PageDialog.DataEventHandling = PageEventHandlingType.ActiveSelection;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.SelectionOrDefault;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;
			return result;
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		public override void OnNewStoryInserted(BStory story, double offset)
		{
			base.OnNewStoryInserted(story, offset);
		}

		/// <summary>
		/// These overrides are empty, so the foundation does not follow foil-level, story-level or
		/// story-height changes; only story insertion passes on to the base.
		/// </summary>
		public override void OnFoilLevelChanged(BStory story, double offset)
		{
		}

		public override void OnStoryLevelChanged(BStory story, double offset)
		{
		}

		public override void OnStoryHeightChanged(BStory story, double offset)
		{
		}

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.ValueType)]
		public Foundation.BaseStripFoundationProperties FoundationProps => objectProps.GetTypedObject(typeof(Foundation.BaseStripFoundationProperties), forceCreation: true) as Foundation.BaseStripFoundationProperties;

		/// <summary>
		/// This property and FoundationProps return the same typed object, which is created on
		/// first access if it is missing, so Props is either the foundation type or null.
		/// </summary>
		public override Wall.BaseWallProperties Props => objectProps.GetTypedObject(typeof(Foundation.BaseStripFoundationProperties), forceCreation: true) as Foundation.BaseStripFoundationProperties;
	}
}
