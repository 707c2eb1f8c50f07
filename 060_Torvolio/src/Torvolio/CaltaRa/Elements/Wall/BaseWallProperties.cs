/*
 * Holds the configurable data of a wall and moves it between wall objects, serialized streams,
 * stored user defaults and a property dialog with a 3D preview. The data covers type, thickness,
 * length, height, bearing depth, line and texture settings, paneling thicknesses and intersection
 * mode. The constructor picks per-type default sizes and line styles. The copy constructor,
 * CopyValuesTo and Clone rebuild the line, transform and paneling lists, so a copy does not hold
 * the same list objects as its source. The deserialization constructor reads newer fields only
 * when DataVersion allows and falls back to defaults otherwise. ReadDefaults and WriteDefaults
 * share the same option keys and material slots 0, 1 and 2, named top, bottom and lateral.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Collections;
using Torvolio.Preview;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyVisu;
using System.Windows.Forms;
using System.Reflection;

namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Contains all configurable properties for the BaseWall class.
	/// </summary>
	[Serializable()]
	[ClassVersionAttribute(4)]
	public class BaseWallProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider, IAssignableObjectWithOptions, ICyDialogHtmlHelpProvider
	{
		/// <summary>
		/// Drives the default thickness, line style and materials, and picks the configuration
		/// category once a parent is set.
		/// </summary>
		private WallType			fWallType;
		private double				fThickness;
		private double				fLength;
		private double				fHeight;
		private LineProperties		fRevealLineProps;
		private double			fBearingDepth;
		private bool			fUseLayoutBearing;
		/// <summary>
		/// Three transforms used as top (0), bottom (1) and lateral (2), matching the option names
		/// in ReadDefaults and WriteDefaults. The field is readonly, so copies write into this list
		/// instead of replacing it.
		/// </summary>
		private readonly Transform3DList	fTexTransform;
		/// <summary>
		/// Holds boxed doubles. ReadDefaults and WriteDefaults index entry 0 directly, so every
		/// constructor leaves at least one entry in the list.
		/// </summary>
		private ArrayList			fPanelingThickness;
		/// <summary>
		/// Has one entry for most wall types and four for beams and strip foundations. Entry 0 is
		/// the one read from defaults, written to defaults and serialized under the LineProps keys.
		/// </summary>
		private readonly BaseList<LineProperties>	fWallFaceLineProps;
		private TorvolioPreview			fPreview3D;
	/// <summary>
	/// Readonly vector that is changed in place. AdjustCenterLineAndThickness writes it, and the
	/// CenterLineAdjustment setter copies values into it rather than swapping the instance.
	/// </summary>
	private readonly Vector3	fCenterLineAdjustment = new Vector3();
		/// <summary>
		/// Separate wall built only for the dialog preview. It is created lazily by
		/// CreatePreviewObject or UpdatePreviewObject.
		/// </summary>
		private	BaseWall			fPreviewObject;
		private bool fAutoHeight;
		private IntersectionMode	fIntersectionMode;
		/// <summary>
		/// Set by SettingValue and reset to 1 after each thickness adjustment, so a chosen side
		/// applies to one thickness change only.
		/// </summary>
		private int fRelatedWallSide = 1; //the wall side to move, used in interaction only 0=left 1=middle 2=right
		private CenterlineAdjustmentType fCenterlineAdjustmentType;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public BaseWallProperties(Type baseObjectType, int subType, bool createDefaultMaterials) : base(baseObjectType, subType)
		{
			// Matches ClassVersionAttribute(4). The deserialization constructor gates its reads of
			// newer fields on this value.
			DataVersion = 4;
			preferedPageDialog = PageDialogType.Preview2D3D;

			if(baseObjectType == typeof(BaseDormer) || baseObjectType.IsSubclassOf(typeof(BaseDormer)))
				fWallType = WallType.Outer; //wall type is unspecific therefor set to defaul
			else
				fWallType = (WallType)subType;

			// These are the outer-wall values. Any wall type the switch below does not list keeps
			// them, for example Outer keeps 0.365 m thickness, 2.8 m height and 0.15 m bearing
			// depth.
			fThickness = 0.365;
			fLength = 5; //m
			fHeight = 2.8; //m
			fBearingDepth = 0.15; //m
			fUseLayoutBearing = false;
			switch(fWallType)
			{
				case WallType.CarryingInner:
					fThickness = 0.175;
					break;

				case WallType.NotCarryingInner:
					fThickness = 0.115;
					break;

				case WallType.LightWeight:
					fThickness = 0.10;
					break;

				case WallType.Moveable: //thickness has to be a valid parameter. 0 crashes the IWallInfo interface in C#
					fThickness = 0.10;
					// Only moveable walls get a non-default intersection mode here. Every other
					// type keeps the enum's default value.
					fIntersectionMode = IntersectionMode.AdjustItselfOnly;
					break;
				case WallType.DivideRoom:
					fThickness = 0.01;
					break;
				// Beams share low proportions, 0.1 m thick and 0.15 m high, and have no bearing
				// depth.
				case WallType.UnderBeam:
				case WallType.UpstandBeam:
					fThickness = 0.1;
					fHeight = 0.15;
					fBearingDepth = 0;
					break;
				case WallType.StripFoundation:
					fThickness = 0.45;
					fHeight = 0.8;
					fBearingDepth = 0;
					break;
			}

			// One transform per face group, in the top, bottom, lateral order that ReadDefaults
			// and WriteDefaults index by 0, 1 and 2.
			fTexTransform = new Transform3DList();
			fTexTransform.Add(new Transform3D());
			fTexTransform.Add(new Transform3D());
			fTexTransform.Add(new Transform3D());

			// Seeds the list with a single 0.01 m entry so that index 0 exists for the defaults
			// code.
			fPanelingThickness = new ArrayList();
			fPanelingThickness.Add(0.01);

			fAutoHeight = true;

			///////////////////////////////////////////////////////////////

			fWallFaceLineProps = new BaseList<LineProperties>();
			// Shared base style. The pen is reset to Solid and then overridden for UnderBeam
			// (Dashed) and DivideRoom (Double).
			LineProperties lp = new LineProperties(LineStyle.Dotted, 0.25F, Color.Black);
			lp.PenStyle = PenStyle.Solid;
			lp.FillProperties = new FillProperties();

			if(fWallType == WallType.UnderBeam)
				lp.PenStyle = PenStyle.Dashed;
			else if(fWallType == WallType.DivideRoom)
			{
				lp.PenStyle = PenStyle.Double;
			}

			// These three types get four independent copies of the style. Every other type gets
			// the single instance lp itself.
			if(fWallType == WallType.UnderBeam || fWallType == WallType.UpstandBeam || fWallType == WallType.StripFoundation)
			{
				fWallFaceLineProps.Add(new LineProperties(lp));
				fWallFaceLineProps.Add(new LineProperties(lp));
				fWallFaceLineProps.Add(new LineProperties(lp));
				fWallFaceLineProps.Add(new LineProperties(lp));
			}
			else
				fWallFaceLineProps.Add(lp);


			////////////////////////////////////////////////

			this.fRevealLineProps = new LineProperties();
			// Reveal lines start as a value copy of the first wall face line style, not as a
			// shared reference.
			fRevealLineProps.CopyValuesFrom(fWallFaceLineProps[0]);

			// Passing false leaves the materials empty. ReadDefaults fills materials only when the
			// list is empty, so this lets it supply user materials later.
			if(createDefaultMaterials)
			{
		    CreateDefaultMaterials();
			}
		}

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public BaseWallProperties(BaseWallProperties source) : base(source)
    {
      if(source == null)
        throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseWallProperties' object using a null reference.");

      // Center line adjustment, related wall side and centerline adjustment type are not copied
      // here. The copy starts with the field initializers instead, a fresh zero vector and side 1.
      fWallType = source.WallType;
      fThickness = source.Thickness;
      fLength = source.Length;
      fHeight = source.Height;

			fRevealLineProps = new LineProperties();
      fRevealLineProps.CopyValuesFrom(source.RevealLineProps);
      
      fBearingDepth = source.fBearingDepth;
		  fUseLayoutBearing = source.fUseLayoutBearing;

			// Each transform, paneling value and face line is copied one by one, so editing the
			// clone's entries leaves the source unchanged.
			fTexTransform = new Transform3DList();
			foreach(Transform3D tr in source.fTexTransform)
				fTexTransform.Add(new Transform3D(tr));

			fPanelingThickness = new ArrayList();
			foreach(double pt in source.PanelingThickness)
				fPanelingThickness.Add(pt);

			fWallFaceLineProps = new BaseList<LineProperties>();
			foreach (LineProperties lp in source.WallFaceLineProps)
				fWallFaceLineProps.Add(new LineProperties(lp));

		  fAutoHeight = source.AutoHeight;
			fIntersectionMode = source.IntersectionMode;
    }

    /// <summary>
    /// Constructor for deserialization.
    /// </summary>
		protected BaseWallProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The wall type is stored as an int. A value below Outer or above 8 is replaced by
			// Outer instead of being cast unchecked.
			int wallTyp = (int)info.GetValue("WallType", typeof(int));
			if(wallTyp < (int)WallType.Outer || wallTyp > 8)
				wallTyp = (int)WallType.Outer; //in case of an error, default to valid value

			fWallType					= (WallType)wallTyp;
			fThickness					= (double)info.GetValue("Thickness", typeof(double));
			fLength						= (double)info.GetValue("Length", typeof(double));
			fHeight						= (double)info.GetValue("Height", typeof(double));
			fRevealLineProps			= (LineProperties)info.GetValue("RevealLineProps", typeof(LineProperties));
			fBearingDepth				= (double)info.GetValue("BearingDepth", typeof(double));
			fUseLayoutBearing			= (bool)info.GetValue("UseLayoutBearing", typeof(bool));
			fTexTransform				= (Transform3DList)info.GetValue("TexTransform", typeof(Transform3DList));

			// Each version-gated field has its own try block. A failed read is logged at debug
			// level and affects only that field.
			try
			{
				fPanelingThickness = null;
				if(DataVersion >= 1)
					fPanelingThickness = (ArrayList)info.GetValue("PanelingThickness", typeof(ArrayList));
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Deserialization constructor", ex, LoggingType.Debug);
			}

			// Null here means DataVersion was 0 or the read failed. In that case the list gets the
			// same single 0.01 m entry a new object has.
			if(fPanelingThickness == null)
			{
				fPanelingThickness = new ArrayList();
				fPanelingThickness.Add(0.01);
			}

			try
			{
				// Streams older than version 2 keep AutoHeight at true.
				fAutoHeight = true;
				if(DataVersion >= 2)
					fAutoHeight = (bool)info.GetValue("AutoHeight", typeof(bool));
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Deserialization constructor", ex, LoggingType.Debug);
			}

			try
			{
				// Streams older than version 3 leave the intersection mode at its enum default.
				if(DataVersion >= 3)
					fIntersectionMode = (IntersectionMode)info.GetValue("IntersectionMode", typeof(IntersectionMode));
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Deserialization constructor", ex, LoggingType.Debug);
			}

			try
			{
				fWallFaceLineProps = null;
				if(DataVersion >= 4)
					fWallFaceLineProps = (BaseList<LineProperties>)info.GetValue("WallFaceLineProps", typeof(BaseList<LineProperties>));
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Deserialization constructor", ex, LoggingType.Debug);
			}

			if(fWallFaceLineProps == null) //old version contains only one value: LineProps0
			{
				fWallFaceLineProps = new BaseList<LineProperties>();
				// This read sits outside any try block. If the stream lacks LineProps0,
				// SerializationInfo.GetValue throws and construction fails.
				LineProperties lp = (LineProperties)info.GetValue("LineProps0", typeof(LineProperties));
				fWallFaceLineProps.Add(lp);
			}
		}

		/// <summary>
		/// Public wrapper that raises the dialog update with a null argument.
		/// </summary>
		public void StartFireUpdateDialog()
		{
			this.FireUpdateDialog(null);
		}

		/// <summary>
		/// Maps an int wall type to a localized label. Outer, and any value not listed such as
		/// beams and strip foundations, returns the outer label. DivideRoom uses the
		/// "strWallTypeVirtual" resource.
		/// </summary>
		public static String GetTypeDescription(int index)
		{
			string typeStr = ResourceHelper.GetString("strWallTypeOuter");
			switch(index)
			{
				case (int)WallType.CarryingInner:
					typeStr = ResourceHelper.GetString("strWallTypeCarryingInner");
					break;
				case (int)WallType.NotCarryingInner:
					typeStr = ResourceHelper.GetString("strWallTypeNotCarryingInner");
					break;
				case (int)WallType.LightWeight:
					typeStr = ResourceHelper.GetString("strWallTypeLightWeight");
					break;
				case (int)WallType.Moveable:
					typeStr = ResourceHelper.GetString("strWallTypeMoveable");
					break;
				case (int)WallType.DivideRoom:
					typeStr = ResourceHelper.GetString("strWallTypeVirtual");
					break;
			}
			
			return typeStr;
		}

    /// <summary>
    /// Index 0 is top, 1 is bottom and 2 is outer. An index above 2 is matched against segment
    /// MatID values on every side of the parent wall. If nothing matches, or the parent is not a
    /// BaseWall, the switch default returns the inner label.
    /// </summary>
    public string GetMatWallFaceDescription(int index, out bool selected)
		{
      selected = false;
			if(index > 2)
			{
				BaseWall wall = Parent as BaseWall;
				if(wall != null)
				{
					foreach(WallSide side in wall.WallSides)
					{
						foreach(WallSegment segment in side.Segments)
						{
							BRoom room = segment.Reference as BRoom;
							// The first segment whose MatID equals the index decides the text.
							// selected is true only when that segment is the wall's
							// SelectedSegment.
							if(segment.MatID == index)
							{
								if(wall.SelectedSegment != null && segment == wall.SelectedSegment)
									selected = true;

								// The converter gives a display string for the side location.
								// Without one, the enum's ToString is used.
								TypeConverter typeConv = TypeDescriptor.GetConverter(typeof(WallFaceLocation));

								string locStr;

								if(typeConv != null)
									locStr = typeConv.ConvertToString(side.Location);
								else
									locStr = side.Location.ToString();
								
								// A segment that refers to a BRoom is labelled with the room's
								// object name and the location. Otherwise the generic inner label
								// is used.
								if(room != null)
									return String.Format("{0} ({1})",
										room.Props.ObjectName,
										locStr);
								else
									return String.Format("{0} ({1})",
										ResourceHelper.GetString("strMatWallFaceInner"),
										locStr);
							}
						}
					}
				}
			}

			string returnStr;
			switch (index)
			{
				case 0:
					returnStr = ResourceHelper.GetString("strMatWallFaceTop");
					break;
				case 1:
					returnStr = ResourceHelper.GetString("strMatWallFaceBottom");
					break;
				case 2:
					returnStr = ResourceHelper.GetString("strMatWallFaceOuter");
					break;
				default:
					returnStr = ResourceHelper.GetString("strMatWallFaceInner");
					break;
			}

			return returnStr;
		}

		/// <summary>
		/// If the new thickness is near equal to the current one, the method returns early. In that
		/// case neither the adjustment nor fRelatedWallSide is reset. Otherwise the adjustment is
		/// recomputed and the new thickness stored.
		/// </summary>
		public double AdjustCenterLineAndThickness(double newThickness, double offset)
		{
			//return thickness if it has been changed away from the one currently applied on the wall
			if(Util.NearEqual(fThickness, newThickness))
        return fThickness;

			// The adjustment is cleared first, so side 1 or a parent that is not a BaseWall yields
			// a zero shift.
			fCenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);

			BaseWall wall = Parent as BaseWall;

			if(fRelatedWallSide == 0 || fRelatedWallSide == 2)
			{
				if(wall != null)
				{
					//calculate center axis to allow text transform remains on wall while changing thickness
					double distance = 0.5 * (fThickness - newThickness) + offset;
					// Example: thickness 0.365 changing to 0.24 with offset 0 gives distance 0.5 *
					// 0.125 = 0.0625. The wall direction is scaled to that length and turned
					// perpendicular, so the axis moves 0.0625 m across the wall.
					Vector2 centerMove = new Vector2(wall.Direction);
					centerMove.Scale(distance);
					centerMove.Perpendicular();

					//invert direction if wall is not completly oupter wall and has inner wall sides.
					if(wall.IsCompletelyOutside() || wall.IsInnerWall())
					{
						// In this branch only side 0 flips the direction. Side 2 keeps it as
						// computed.
						if(fRelatedWallSide == 0)
							centerMove.Invert();
					}
					else
					{
            // For mixed walls the flip depends on which side is inner. Inner location 0 with side
            // 2 flips, and inner side Left with side 0 flips. If there is no inner side, nothing
            // flips.
            WallSide innerSide = wall.GetInnerWallSide();

            if(innerSide != null)
						{
							if((int)innerSide.Location == 0 && fRelatedWallSide == 2)
								centerMove.Invert();

							if(innerSide.Location == WallFaceLocation.Left && fRelatedWallSide == 0)
								centerMove.Invert();
						}
					}

					// Only x and y are set, so z stays 0 from the clear above.
					fCenterLineAdjustment.x = centerMove.x;
					fCenterLineAdjustment.y = centerMove.y;
				}
			}
      
      // Reset to the middle side, so a later thickness change without a new SettingValue call
      // moves no side.
      fRelatedWallSide = 1;
			fThickness = newThickness;
			
			return fThickness;
		}

    /// <inheritdoc />
    public override String GetCategoryName(CyConfigCategoryType categoryType)
    {
      // With a parent, the category follows the current WallType rather than the subType the
      // object was built with, so a changed type reads its own category.
      if(Parent != null)
        return GlobalConfig.GetCategoryName(categoryType, type, (int)WallType, this);
      else
        return GlobalConfig.GetCategoryName(categoryType, type, subType, this);
    }

	  /// <inheritdoc />
		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			if(destination == (CyDialogData)this)
			{
				return;
			}

			BaseWallProperties target = (BaseWallProperties)destination;
			if(target == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseWallProperties'.", "destination");
			}

      base.CopyValuesTo(destination);
      
      target.WallType = fWallType;
			target.Thickness = fThickness;
			target.Length = fLength;
			target.Height = fHeight;

			fRevealLineProps.CopyValuesTo(target.fRevealLineProps);

			target.fBearingDepth = fBearingDepth;
			target.fUseLayoutBearing = fUseLayoutBearing;
			fTexTransform.CopyValuesTo(target.fTexTransform);

			// The target lists are cleared first, so their lengths end up matching this object's
			// lists.
			target.fPanelingThickness.Clear();
			foreach(double pt in fPanelingThickness)
				target.fPanelingThickness.Add(pt);

			target.fWallFaceLineProps.Clear();
			foreach (LineProperties lp in fWallFaceLineProps)
				target.fWallFaceLineProps.Add(new LineProperties(lp));

			target.fCenterLineAdjustment.CopyValuesFrom(fCenterLineAdjustment);
			target.fAutoHeight = fAutoHeight;
			target.IntersectionMode = fIntersectionMode;
		}

    /// <inheritdoc />
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // Sets how the page dialog handles data, defaults and preview events, then raises the adding
      // and added events in that order. It always returns true.
      AddDialogPagesEventArgs arg = new AddDialogPagesEventArgs(args);

      args.PageDialog.DataEventHandling = PageEventHandlingType.SubscribeAll;
      args.PageDialog.DefaultsEventHandling = PageEventHandlingType.SubscribeExcept3D;
      args.PageDialog.PreviewEventHandling = PageEventHandlingType.InitializeObject;

      FireAddingDialogPages(arg);

      FireAddedDialogPages(arg);

		// Makes sure a preview wall exists once the pages are in place.
		if(fPreviewObject == null)
			CreatePreviewObject();

      return true;
    }

    /// <inheritdoc />
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // success turns false when the category is missing or any expected scalar option is absent,
      // but the remaining options are still read. An absent option keeps the current value, while
      // an option with a null value uses the hard-coded fallback.
      bool success = true;

      CyConfigCategory category = eventArgs.ConfigCategory;
      if(category != null)
      {
				// Without a stored option the properties keep the wall type they were made for.
				int wallTypeValue = (int)fWallType;
				CyConfigOption option = category.Options["WallType"];
				if(option == null)
					success = false;
				else
					wallTypeValue = option.Value != null ? (int)option.Value : (int)WallType.Outer;
				
				//plausibility check
				if(wallTypeValue < (int)WallType.Outer || wallTypeValue > Enum.GetValues(typeof(WallType)).GetUpperBound(0))
					wallTypeValue = (int)WallType.Outer;
      	// An out-of-range stored value becomes Outer before it is used to choose the thickness and
      	// materials below.
      	fWallType = (WallType)wallTypeValue;

				// Fallback thickness for a null stored value. Beams and strip foundations are not
				// listed and use 0.1; for example, DivideRoom gives 0.01.
				double thickness = 0.1D;
				switch(fWallType)
				{
					case WallType.Outer:
						thickness = 0.365D;
						break;

					case WallType.CarryingInner:
						thickness = 0.175D;
						break;

					case WallType.NotCarryingInner:
						thickness = 0.115D;
						break;

					case WallType.LightWeight:
						thickness = 0.10D;
						break;

					case WallType.Moveable:
						thickness = 0.10D;
						break;
					case WallType.DivideRoom:
						thickness = 0.01D;
						break;
				}

				option = category.Options["Thickness"];
				if(option == null)
					success = false;
				else
        	fThickness = option.Value != null ? (double)option.Value : thickness;

				option = category.Options["Length"];
				if(option == null)
					success = false;
				else
       		fLength = option.Value != null ? (double)option.Value : 10D;

				option = category.Options["Height"];
				if(option == null)
					success = false;
				else
        	fHeight = option.Value != null ? (double)option.Value : 2.8D;

        // Only the first face line style and the reveal line style come from defaults. The other
        // entries of a four-entry list are left untouched.
        if(!fWallFaceLineProps[0].ReadDefaults(eventArgs))
          success = false;

        if(!fRevealLineProps.ReadDefaults(eventArgs))
          success = false;

				option = category.Options["BearingDepth"];
				if(option == null)
					success = false;
				else
        	fBearingDepth = option.Value != null ? (double)option.Value : 0.15D;

        option = category.Options["UseLayoutBearing"];
        if(option == null)
          success = false;
        else
          fUseLayoutBearing = option.Value != null ? (bool)option.Value : false;

        // Unlike the scalars, a missing or null transform option resets the matrix to identity.
        option = category.Options["TopTexTransform"];
        if(option != null && option.Value != null)
        {
          Matrix4 m = (Matrix4)option.Value;
          fTexTransform[0].Matrix = m;
        }
        else
          fTexTransform[0].Matrix = Matrix4.identityMatrix;
          
        option = category.Options["BottomTexTransform"];
        if(option != null && option.Value != null)
        {
          Matrix4 m = (Matrix4)option.Value;
          fTexTransform[1].Matrix = m;
        }
        else
          fTexTransform[1].Matrix = Matrix4.identityMatrix;
          
        option = category.Options["LateralTexTransform"];
        if(option != null && option.Value != null)
        {
          Matrix4 m = (Matrix4)option.Value;
          fTexTransform[2].Matrix = m;
        }
        else
          fTexTransform[2].Matrix = Matrix4.identityMatrix;

        option = category.Options["PanelingThickness"];
        if(option != null && option.Value != null)
          fPanelingThickness[0] = (double)option.Value;
        else
          fPanelingThickness[0] = 0.01;

        option = category.Options["AutoHeight"];
        if(option != null && option.Value != null)
          fAutoHeight = (bool)option.Value;
        else
          fAutoHeight = true;
      }
      else
        success = false;

      // load default material set

			if(materials.Count == 0) // only if no materials have been set for this element
			{
				// For each slot 0 to 2, a user material saved for this type description, wall type
				// and slot is preferred. Otherwise a database default is created, and strip
				// foundations use the common foundation material for all three slots. Each
				// material found gets NoDialogPage2D.
				AECMaterial userMat = AECManager.UserMaterials[UniqueTypeDescription, (int)fWallType, 0] as AECMaterial;
        if(userMat == null)
          userMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(fWallType == WallType.StripFoundation ? "aecMatFoundationCommon" : "aecMatWallTop"), false, true) as AECMaterial;
        
        if(userMat != null)
        {
          userMat.MaterialFlags |= MaterialFlags.NoDialogPage2D;
				  materials.Add(userMat);
        }

				userMat = AECManager.UserMaterials[UniqueTypeDescription, (int)fWallType, 1] as AECMaterial;
        if(userMat == null)
          userMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(fWallType == WallType.StripFoundation ? "aecMatFoundationCommon" : "aecMatWallBottom"), false, true) as AECMaterial;
        
        if(userMat != null)
        {
          userMat.MaterialFlags |= MaterialFlags.NoDialogPage2D;
          materials.Add(userMat);
        }

				userMat = AECManager.UserMaterials[UniqueTypeDescription, (int)fWallType, 2] as AECMaterial;
				if(userMat == null)
					userMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(fWallType == WallType.StripFoundation ? "aecMatFoundationCommon" : "aecMatWallLateral"), false, true) as AECMaterial;

				if(userMat != null)
				{
					userMat.MaterialFlags |= MaterialFlags.NoDialogPage2D;
					materials.Add(userMat);
				}
			}

      // If every lookup and creation failed, the built-in material set is tried as a last resort.
      if(materials.Count == 0)
        CreateDefaultMaterials();

      return success;
    }

    /// <inheritdoc />
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // user config
      CyConfigCategory category = eventArgs.ConfigCategory;
      if(category == null)
        return false;

      // Options are fetched with the second argument set to true. Scalars are written only when
      // the option exists and already holds a non-null value, while transforms, paneling and
      // AutoHeight are written whenever the option exists.
      int wallTypeValue = (int)fWallType;
      CyConfigOption option = category.Options["WallType", true];
      if(option != null && option.Value != null)
        option.Value = wallTypeValue;

      option = category.Options["Thickness", true];
      if(option != null && option.Value != null)
        option.Value = fThickness;

      option = category.Options["Length", true];
      if(option != null && option.Value != null)
        option.Value = fLength;
        
      option = category.Options["Height", true];
      if(option != null && option.Value != null)
        option.Value = fHeight;

      fWallFaceLineProps[0].WriteDefaults(eventArgs);
      fRevealLineProps.WriteDefaults(eventArgs);

      option = category.Options["BearingDepth", true];
      if(option != null && option.Value != null)
        option.Value = fBearingDepth;

      option = category.Options["UseLayoutBearing", true];
      if(option != null && option.Value != null)
        option.Value = fUseLayoutBearing;

      option = category.Options["TopTexTransform", true];
      if(option != null)
        option.Value = fTexTransform[0].Matrix;

      option = category.Options["BottomTexTransform", true];
      if(option != null)
        option.Value = fTexTransform[1].Matrix;

      option = category.Options["LateralTexTransform", true];
      if(option != null)
        option.Value = fTexTransform[2].Matrix;

      option = category.Options["PanelingThickness", true];
      if(option != null)
        option.Value = fPanelingThickness[0];

      option = category.Options["AutoHeight", true];
      if(option != null)
        option.Value = fAutoHeight;

      // write material set
      AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, (int)fWallType, 0, materials[0] as AECMaterial));
      // Stores material slots 0 to 2 under the same keys ReadDefaults looks up. materials must
      // hold at least three entries here, because they are indexed directly.
      AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, (int)fWallType, 1, materials[1] as AECMaterial));
      AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, (int)fWallType, 2, materials[2] as AECMaterial));
      // The user material set is written before the configuration changes are persisted. The
      // result of that persist call is returned.
      AECManager.UserMaterials.Write();

      return category.Configuration.PersistChanges();
    }

    #region ICyDialogPreviewProvider members

    /// <inheritdoc />
    public TorvolioPreview Preview3D
    {
			get { return fPreview3D; }
			set { fPreview3D = value; }
    }

		/// <inheritdoc />
		public Object PreviewObject
		{
			get { return fPreviewObject; }
		}

    /// <inheritdoc />
    public void CreatePreviewObject()
    {
      // The preview is built once. With a BaseWall parent it mirrors the parent's geometry;
      // otherwise it is a 4 m long, 2.8 m high dummy wall that uses this object itself as its
      // properties.
      if(fPreviewObject == null)
      {
      	BaseWall w = Parent as BaseWall;

      	if(w != null)
      	{
					// The preview gets a clone of these properties and a copy of the parent's
					// layout properties, not the parent's own instances.
					BaseWallProperties copyWProps = (BaseWallProperties)Clone();
					BaseLayoutProperties copyLProps = new BaseLayoutProperties(w.LayoutProps);

					fPreviewObject = new BaseWall(w.CenterLine.p1, w.CenterLine.p2, 0, Height, (BaseWallProperties)copyWProps, (BaseLayoutProperties)copyLProps);

          //copy data to preview wall
          for(int side = 0; side < 4; side++)
          {
            // All four wall sides receive cloned segments from the edited wall before edges and
            // the solid are built from them.
            fPreviewObject.WallSides[side].Segments.Clear();
            fPreviewObject.WallSides[side].Segments.AddRange(w.WallSides[side].Segments.Clone() as WallSegmentList);
          }

          //copy edges defining space between outer sides that is occupied by the wall
          fPreviewObject.BuildEdgesFromSegments(false);

          // copy inner Polygone as it was determined by the editing wall
          fPreviewObject.InnerPoly.CopyValuesFrom(w.InnerPoly);

          // The solid is built only after sides, edges and inner polygon are set. Cutting openings
          // and clipping by ceilings then act on that solid, so this order is required.
          fPreviewObject.ConstructSolidGeometry();

          // clip solid against installed openings and walls that define the vertical extension of the editting wall
					foreach(BaseOpening o in w.Openings)
						fPreviewObject.CutOutOpening(o);
					
					// Ceilings on the parent wall's story clip the preview vertically. When no
					// environment exists for the document, no clipping happens.
					BEnvironment env = AECManager.GetEnvironment(w.Document);
					
					if(env != null)
					{
						foreach(BaseCeiling c in env.GetObjects(ObjectSearchScope.GivenObject, w.ParentStory, typeof(BaseCeiling)))
							fPreviewObject.ClipAgainstSolids(c.Solids);
					}
        }
        else
        {
          fPreviewObject = new BaseWall(Vector3.zeroVector, new Vector3(4D, 0D, 0D), 0D, 2.8D, this, new BaseLayoutProperties(typeof(BaseWall), (int)fWallType, false));
          Parent = null; //important - because the geometry of the dummy wall will otherwise not be build correctly
          fPreviewObject.ConstructSolidGeometry();
        }
      }

      // The scene is cleared and refilled only when a preview control has been assigned.
      if(fPreview3D != null)
      {
        fPreview3D.Scene.ClearScene();
        ISceneNode visu = fPreviewObject.GetVisualizationObject();
        fPreview3D.Scene.AddObject(visu);
        fPreview3D.ShowAll();
      }
    }

    /// <inheritdoc />
    public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {
      // Without an existing preview, this only creates one: a copy of the parent wall, or a dummy
      // using the current length and height. With an existing preview, it applies the dialog data,
      // rebuilds the solid and recuts openings and ceilings, but only when the parent wall has a
      // story.
      if(fPreviewObject == null)
      {
				if(Parent != null && Parent is BaseWall)
					fPreviewObject = new BaseWall(Parent as BaseWall);
				else
					fPreviewObject = new BaseWall(Vector3.zeroVector, new Vector3(fLength, 0D, 0D), 0D, fHeight, this, new BaseLayoutProperties(typeof(BaseWall), 0, false));
			}
			else
			{
				fPreviewObject.ApplyDataToObject(this, eventArgs);
				fPreviewObject.ConstructSolidGeometry();

				BaseWall w = Parent as BaseWall;
				if(w != null && w.ParentStory != null)
				{
					foreach(BaseOpening o in w.Openings)
						fPreviewObject.CutOutOpening(o);

					BEnvironment env = AECManager.GetEnvironment(w.Document);
					if(env != null)
					{
						foreach(BaseCeiling c in env.GetObjects(ObjectSearchScope.GivenObject, w.ParentStory, typeof(BaseCeiling)))
							fPreviewObject.ClipAgainstSolids(c.Solids);
					}
				}
			}

      if(fPreview3D != null)
      {
        fPreview3D.Scene.ClearScene();
        fPreview3D.Scene.AddObject(fPreviewObject.GetVisualizationObject());
        fPreview3D.Refresh();
      }
    }
    #endregion

    /// <inheritdoc />
    public override object Clone()
    {
      // Goes through the copy constructor, so the center line adjustment and related side are not
      // carried into the clone.
      return new BaseWallProperties(this);
    }

    /// <inheritdoc />
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
			DataVersion = 4;
			base.GetObjectData(info, context);
      info.AddValue("WallType", (int)fWallType);
      info.AddValue("Thickness", fThickness);
			info.AddValue("Length", fLength);
			info.AddValue("Height", fHeight);
			// Entry 0 is also written under the LineProps0 key read by the deserialization
			// fallback. That path is taken only when WallFaceLineProps is absent or unreadable.
			info.AddValue("LineProps0", fWallFaceLineProps[0]);
			info.AddValue("LineProps1", fWallFaceLineProps[0]);
			info.AddValue("LineProps2", fWallFaceLineProps[0]);
			info.AddValue("LineProps3", fWallFaceLineProps[0]);
			info.AddValue("RevealLineProps", fRevealLineProps);
      info.AddValue("BearingDepth", fBearingDepth);
      info.AddValue("UseLayoutBearing", fUseLayoutBearing);
      info.AddValue("TexTransform", fTexTransform);
      info.AddValue("PanelingThickness", fPanelingThickness);
      info.AddValue("AutoHeight", fAutoHeight);
      info.AddValue("IntersectionMode", fIntersectionMode);
			// The full list goes under the key that is read back for DataVersion 4 and above.
			info.AddValue("WallFaceLineProps", fWallFaceLineProps);
    }

		/// <inheritdoc />
		public void OnThicknessChanged(ThicknessChangedEventArgs e)
		{
			// Goes through the Thickness setter so the center line adjustment applies, then
			// refreshes the dialog.
			Thickness = e.Thickness;
			FireUpdateDialog(null);
		}

		#region Assignable members
		[AssignableProperty(typeof(ResourceHelper), "strWallType", AssignablePropertyType.Basic)]
		public WallType WallType
		{
			get { return fWallType; }
			set { fWallType = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strThickness", AssignablePropertyType.Basic, OptionsControlType = typeof(WallThicknessOptionsControl))]
		public double Thickness
		{
			get { return fThickness; }
			// Routes through the adjustment with offset 0. For example, setting 0.24 on a 0.365
			// wall with side 2 selected shifts the axis by 0.0625 m.
			set { AdjustCenterLineAndThickness(value, 0.0); }
		}

		[AssignableProperty(typeof(ResourceHelper), "strLength", AssignablePropertyType.Basic)]
		public double Length
		{
			get { return fLength; }
			set { fLength = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Basic)]
		public double Height
		{
			get { return fHeight; }
			set { fHeight = value; }
		}
		#endregion

		[AssignableProperty(typeof(ResourceHelper), "strRevealLineProps", AssignablePropertyType.Appearance)]
		public LineProperties RevealLineProps
		{
			get { return fRevealLineProps; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strBearingDepth", AssignablePropertyType.Basic)]
		public double BearingDepth
		{
			get
			{
				// The layout's bearing depth is used only when the own depth is near zero,
				// UseLayoutBearing is set and the parent wall has layout properties. For example,
				// 0 with the flag set and a layout value of 0.2 returns 0.2. A non-zero own depth
				// wins even when the flag is set.
				if(Util.NearZero(fBearingDepth) && fUseLayoutBearing)
				{
					BaseWall wall = Parent as BaseWall;
					if(wall != null)
					{
						if(wall.LayoutProps != null)
							return wall.LayoutProps.BearingDepth;
					}
				}

				return fBearingDepth;
			}
			set { fBearingDepth = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strUseLayoutBearing", AssignablePropertyType.Basic)]
		public bool UseLayoutBearing
		{
			get { return fUseLayoutBearing; }
			set { fUseLayoutBearing = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strPanelingThickness", AssignablePropertyType.Basic)]
		public ArrayList PanelingThickness
		{
			get { return fPanelingThickness; }
			// Writes values into the existing list and never changes its count. For example, a
			// three-entry list set to [0.02] becomes 0.02, 0.02, 0.02, and extra entries in a
			// longer value are ignored. A null value is ignored.
			set
			{
				if(value != null)
				{
					int newLength = value.Count;
					int oldLength = fPanelingThickness.Count;

					if(newLength == oldLength)
					{
						for(int i = 0; i < newLength; i++)
							fPanelingThickness[i] = (double)value[i];
					}
					else if(newLength > oldLength)
					{
						for(int i = 0; i < oldLength; i++)
							fPanelingThickness[i] = (double)value[i];
					}
					else if(newLength < oldLength)
					{
						for(int i = 0; i < newLength; i++)
							fPanelingThickness[i] = (double)value[i];

						for(int i = newLength; i < oldLength; i++)
							fPanelingThickness[i] = (double)value[newLength - 1];
					}
				}
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strWallFaceLineProps", AssignablePropertyType.Basic)]
		public BaseList<LineProperties> WallFaceLineProps
		{
			get { return fWallFaceLineProps; }
			// Same length rule as PanelingThickness, but the entries are assigned by reference.
			// For example, a four-entry list set to a one-entry list ends with all four slots
			// holding that same LineProperties object.
			set 
					{
						if(value != null)
						{
							int newLength = value.Count;
							int oldLength = fWallFaceLineProps.Count;

							if(newLength == oldLength)
							{
								for(int i = 0; i < newLength; i++)
									fWallFaceLineProps[i] = value[i];
							}

							if(newLength > oldLength)
							{
								for(int i = 0; i < oldLength; i++)
									fWallFaceLineProps[i] = value[i];
							}

							if(newLength < oldLength)
							{
								for(int i = 0; i < newLength; i++)
									fWallFaceLineProps[i] = value[i];

								for(int i = newLength; i < oldLength; i++)
									fWallFaceLineProps[i] = value[(newLength - 1)];
							}
						} 
					}
		}

		[AssignableProperty(typeof(ResourceHelper), "strWallAutoHeight", AssignablePropertyType.Basic)]
		public bool AutoHeight
		{
			get { return fAutoHeight; }
			set { fAutoHeight = value; }
		}

		/// <summary>
		/// Adjustment for the move of the center axis of the wall. This is needed to move
		/// the wall with the moved wall side due to the change of thickness keeping all text texture
		/// on the wall part. This shows the same behavior regarding to the texture as the adjust function
		/// for the thickness of an opening.
		/// </summary>
		public Vector3 CenterLineAdjustment
		{
			get { return fCenterLineAdjustment; }
			set
			{
				// A null value is ignored, leaving the current adjustment in place.
				if(value != null)
					fCenterLineAdjustment.CopyValuesFrom(value);
			}
		}

		public IntersectionMode IntersectionMode
		{
			get { return fIntersectionMode; }
			set { fIntersectionMode = value; }
		}

		/// <summary>
		/// which wall side is going to be moved if thickness value of wall changes
		/// </summary>
		public int RelatedWallSide
		{
			get { return fRelatedWallSide; }
			set { fRelatedWallSide = value; }
		}

    #region AECProperties implementation
    /// <inheritdoc />
    public override void CreateDefaultMaterials()
    {
	    // Existing materials have their visual materials disposed and are removed before the set
	    // is rebuilt in top, bottom, lateral order. A creation that fails skips its slot, so later
	    // materials shift to lower indices.
	    if(materials.Count > 0)
	    {
		    materials.DisposeVisuMaterials();
		    materials.Clear();
	    }

	    // over all wall materials
	    if(fWallType == WallType.StripFoundation)
	    {
        // Strip foundations get three separately created instances of the same common foundation
        // material.
        AECMaterial matTop = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true) as AECMaterial;

        if(matTop != null)
        {
          matTop.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matTop);
        }
	    
        AECMaterial matBottom = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true) as AECMaterial;

        if(matBottom != null)
        {
					matBottom.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matBottom);
        }
	    
        AECMaterial matLateral = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true) as AECMaterial;

        if(matLateral != null)
        {
					matLateral.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matLateral);
        }
	    }
			else
			{
        AECMaterial matTop = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWallTop"), false, true) as AECMaterial;

        if(matTop != null)
        {
					matTop.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matTop);
        }

        AECMaterial matBottom = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWallBottom"), false, true) as AECMaterial;

        if(matBottom != null)
        {
					matBottom.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matBottom);
        }

        AECMaterial matLateral = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWallLateral"), false, true) as AECMaterial;

        if(matLateral != null)
        {
					matLateral.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			    materials.Add(matLateral);
        }
	    }
    }

		/// <inheritdoc />
		[AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Special)]
		public override Transform3DList TextureTransformList
		{
			get { return fTexTransform; }
		}
		#endregion

		public CenterlineAdjustmentType CenterLineAdjustmentType
		{
			get { return fCenterlineAdjustmentType; }
			set { fCenterlineAdjustmentType = value; }
		}

		public override void OnReconstructReferences()
		{
			// version 12.0.2
			// fix the missing no property dialog logic

			base.OnReconstructReferences();

			// Gives every loaded material the NoDialogPage2D flag that newly created materials
			// receive in CreateDefaultMaterials and ReadDefaults.
			foreach(IAECMaterial mat in materials)
			{
				AECMaterial m = mat as AECMaterial;
				if((m.MaterialFlags & MaterialFlags.NoDialogPage2D) != MaterialFlags.NoDialogPage2D)
					m.MaterialFlags |= MaterialFlags.NoDialogPage2D;
			}
		}

		public void SettingValue(PropertyInfo propertyInfo, UserControl optionsControl)
		{
			// Resetting first means any property other than Thickness, or a Thickness change
			// without a WallThicknessOptionsControl, moves the middle side. The value set here is
			// read by the next AdjustCenterLineAndThickness call.
			fRelatedWallSide = 1; //will be set to default value after each change on wall properties

			if(optionsControl != null && string.Compare(propertyInfo.Name, "Thickness") == 0) //assignable property call for version 12.0.2
			{
				WallThicknessOptionsControl control = optionsControl as WallThicknessOptionsControl;
				// The control's SelectedIndex is taken as the side, read as 0 for left, 1 for
				// middle and 2 for right by AdjustCenterLineAndThickness.
				if(control != null)
					fRelatedWallSide = control.SelectedIndex;
			}
		}

		public void SetValue(PropertyInfo propertyInfo, UserControl optionsControl)
		{
			//nothing used yet
		}

		#region ICyDialogHtmlHelpProvider

		/// <inheritdoc />
		public void ShowHtmlHelp()
		{
			// Opens the "CreateWalls" help topic.
			Torvolio.CyCore.Application.ShowHtmlHelp("CreateWalls", true);
		}

		#endregion
	}
}
