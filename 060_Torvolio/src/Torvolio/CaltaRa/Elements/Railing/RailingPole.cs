/*
 * Models a railing post as a railing sub-part with an optional base plate, an overhang, and an
 * extra bottom distance used when the post is fixed at a wall. Its data moves through
 * serialization and field-by-field copying. LoadPoleNode turns the post's 3D object file into a
 * scene node scaled to the post height and placed at the start or end of a segment line. Size is
 * recomputed from the profile on each read, except for image profiles.
 */
using System;
using System.IO;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa.Elements.Railing
{
	[Serializable]
	public class RailingPole : RailingSubPart, System.ICloneable
	{
		private bool mo_fixedAtWall;
		/// <summary>
		/// Field defaults apply when the serialized stream lacks a key or the copy source does not
		/// set one.
		/// </summary>
		private double mo_distanceToBottom = 0.05;
		private ProfileType mo_baseType;
		private bool mo_swapBaseDir;
		private bool mo_withBase = true;
		private Vector3 mo_baseSize = new Vector3();
		private double[] mo_baseOverhang = new double[2] { 0.015, 0.015 };
		

		private RailingPole(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		  : base(info, context)
		{
			System.Runtime.Serialization.SerializationInfoEnumerator mo_Enum = info.GetEnumerator();
			while (mo_Enum.MoveNext())
			{
				switch (mo_Enum.Name)
				{
					case "fixedAtWall":
						mo_fixedAtWall = info.GetBoolean(mo_Enum.Name);
						break;
					case "poleDistanceBottom":
						mo_distanceToBottom = info.GetDouble(mo_Enum.Name);
						break;
					case "withBase":
						mo_withBase = info.GetBoolean(mo_Enum.Name);
						break;
					case "baseSize":
						mo_baseSize = (Vector3)info.GetValue(mo_Enum.Name, typeof(Vector3));
						break;
					case "baseOverhang":
						// An overhang stored as a single double instead of an array is read in the
						// catch block and used for both sides.
						try
						{
							mo_baseOverhang = (double[])info.GetValue(mo_Enum.Name, typeof(double[]));
						}
						catch
						{
							mo_baseOverhang[0] = info.GetDouble(mo_Enum.Name);
							mo_baseOverhang[1] = mo_baseOverhang[0];
						}
						break;
					case "baseType":
						mo_baseType = (ProfileType)info.GetInt32(mo_Enum.Name);
						break;
					case "swapBaseDir":
						mo_swapBaseDir = info.GetBoolean(mo_Enum.Name);
						break;
				}
			}
		}

    public RailingPole(RailingPole source)
      : base(source)
    {
      CopyValuesFrom(source);
    }

    #region clone/copy members
    void CopyValuesTo(RailingPole dest)
    {
      dest.mo_fixedAtWall = this.mo_fixedAtWall;
      dest.mo_distanceToBottom = this.mo_distanceToBottom;
      dest.mo_withBase = this.mo_withBase;
      // The vector and array are copied as new objects so the copy and the source can be edited
      // independently.
      dest.mo_baseSize = new Vector3(mo_baseSize);
      dest.mo_baseOverhang = new double[2] { mo_baseOverhang[0], mo_baseOverhang[1] };
      dest.mo_baseType = mo_baseType;
      dest.mo_swapBaseDir = mo_swapBaseDir;
    }
		#endregion

    /// <summary>
    /// Constucts a round railing pole.
    /// </summary>
    /// <param name="height">height of the railing pole</param>
    public RailingPole(double height)
    {
      // Set before CreateDefaultProfiles so the default profile is built for a rotated, round
      // shape.
      ProfileType = ProfileType.Rotated;
      CreateDefaultProfiles(RailingSegment.DefaultPoleWidth, RailingSegment.DefaultPoleWidth);
      BBox2 bbSize = profile.GetBBox();
      size = new Vector3(RailingSegment.DefaultPoleWidth, RailingSegment.DefaultPoleWidth, height);
      // Width and depth come from the profile's bounding box, which replaces the pole width given
      // just above.
      size.x = bbSize.Width;
      size.y = bbSize.Height;
      size.z = height;

      ObjectFile = DefaultObjectFile;

      // Base
      mo_baseSize.x = size.x + 0.03;
      // The base is 0.03 wider than the pole in both directions and 0.03 high. For a 0.04-wide
      // pole that gives a 0.07 by 0.07 plate.
      mo_baseSize.y = size.y + 0.03;
      mo_baseSize.z = 0.03;
      
    }
	/// <summary>
	/// Returns a size vector with width and height of the profile.
	/// </summary>
	public override Vector3 Size
	{
		// Each read overwrites x and y in the size field from the profile box and returns that
		// same object. Writes through Size therefore reach the field, but for non-image profiles x
		// and y are replaced again on the next read.
		get
		{
			if (ProfileType != ProfileType.Image)
			{
				BBox2 bbSize = profile.GetBBox();

				size.x = bbSize.Width;
				size.y = bbSize.Height;
			}
			return size;
		}
	}
    public bool FixedAtWall
    {
      get { return mo_fixedAtWall; }
      set { mo_fixedAtWall = value; }
    }
    public double PoleDistanceBottom
    {
      get
      {
        return mo_distanceToBottom;
      }
      set
      {
        mo_distanceToBottom = value;
      }
    }

    /// <summary>
    /// Wether to use a base or not
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strWithBase", AssignablePropertyType.Editor)]
    public bool WithBase
	{
		get { return mo_withBase; }
		set { mo_withBase = value; }
	}

    /// <summary>
    /// Get/set the Size of the pole's base
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strBaseHeight", AssignablePropertyType.Editor)]
    public Vector3 BaseSize
	{
		get { return mo_baseSize; }
		set { mo_baseSize = value; }
	}

    [AssignableProperty(typeof(ResourceHelper), "strBaseType", AssignablePropertyType.Editor)]
    public ProfileType BaseType
	{   
      get { 
          return mo_baseType; 
      }
		set { mo_baseType = value; }
	}

    #region ICloneable Members
    public object Clone()
    {
      return new RailingPole(this);
    }
    #endregion

		#region ISerializable Interface
		public override void CopyValuesTo(RailingSubPart destination)
		{
			base.CopyValuesTo(destination);

			RailingPole dest = destination as RailingPole;
			if (dest != null)
			{
				CopyValuesTo(dest);
			}
		}

    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);

      info.AddValue("poleDistanceBottom", mo_distanceToBottom);
      info.AddValue("fixedAtWall", mo_fixedAtWall);
			info.AddValue("withBase", mo_withBase);
			info.AddValue("baseSize", mo_baseSize);
			info.AddValue("baseOverhang", mo_baseOverhang);
			info.AddValue("baseType", (int)mo_baseType);
			info.AddValue("swapBaseDir", mo_swapBaseDir);
    }
    #endregion

    public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      return base.ReadDefaults(eventArgs);
    }

    public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      return base.WriteDefaults(eventArgs);
    }

    public override AxisType PlanePosition
    {
      get
      {
        return AxisType.YZ;
      }
    }
		public bool SwapBaseDir
		{
			get { return mo_swapBaseDir; }
			set { mo_swapBaseDir = value; }
		}

    /// <summary>
    /// Returns null when the object file is missing and a fresh load is needed. The loaded node is
    /// cached in ObjectNode and reused until ReloadObject is set.
    /// </summary>
    public ISceneNode LoadPoleNode(Line3 segmentLine, bool isLast = false)
    {
      Vector3 curNodeExt = new Vector3();
      if ((ObjectNode == null || ReloadObject))
      {
        ReloadObject = false;
        if (File.Exists(ObjectFile))
        {
          ObjectNode = (SceneNode)(SceneManager.LoadSceneNode(ObjectFile));
          ObjectNode.HardCenterObject();
          NodeSize = ObjectNode.GetWorldExtends();
          // Height is matched to the pole, plus the wall distance when it is fixed at a wall, and
          // x/y are scaled by the same height ratio. For example, a 1.0-high node and a 0.9 pole
          // not at a wall give factor 0.9 on every axis.
          if (Math.Abs(Size.z - NodeSize.z) > 0.00001)
          {
            curNodeExt.z = Size.z + (FixedAtWall ? PoleDistanceBottom : 0);
            curNodeExt.y = NodeSize.y * (Size.z / NodeSize.z);
            curNodeExt.x = NodeSize.x * (Size.z / NodeSize.z);
          }
          else
            curNodeExt.CopyValuesFrom(NodeSize);
        }
        else
          return null;
      }
      else
      {
        // For the cached node only the target height is reset. Because NodeSize was set to the
        // scaled extents on the previous call, the x/y ratios come out as 1 unless the node has
        // changed since.
        curNodeExt = ObjectNode.GetWorldExtends();
        curNodeExt.z = Size.z + (FixedAtWall ? PoleDistanceBottom : 0);
      }

      ObjectNode.TransformControl.ScaleBy(curNodeExt.x / NodeSize.x,  curNodeExt.y / NodeSize.y, (curNodeExt.z / NodeSize.z));

      ISceneNode result = ObjectNode.Clone(false, false);

      NodeSize = ObjectNode.GetWorldExtends();

      // The pole is inset by half its width from the line's start, or from its end when it is the
      // last pole, so it stays within the segment.
      result.TransformControl.MoveTo(isLast ? segmentLine.CreateCollinearPoint(segmentLine.Length - (Size.x / 2)) : segmentLine.CreateCollinearPoint(Size.x / 2));
      // The node was centred, so raising it by half its height puts its foot at z = 0. A
      // wall-fixed pole is then lowered by the bottom distance.
      result.TransformControl.MoveBy(0, 0, (ObjectNode.GetWorldExtends().z / 2) - (FixedAtWall ? PoleDistanceBottom : 0));
      // The clone keeps a reference back to this pole.
      result.Tag = this;

      Size.x = NodeSize.x;
      Size.y = NodeSize.y;
      // Size records the node's final extents, with the wall distance taken back out of the
      // height.
      Size.z = NodeSize.z - (FixedAtWall ? PoleDistanceBottom : 0);

      if (seperate3DObjectMaterials)
        result.SolidMaterialIndex = 0;

      return result;
    }

    /// <summary>
    /// Returns the value by which the rail width is larger then the pole width
    /// </summary>
    public double BaseOffset
    {
      // Half of the base's extra width over the pole when a base is used, otherwise 0. For
      // example, base 0.07 and width 0.04 give 0.015.
      get { return WithBase && (BaseSize.x > Width) ? (BaseSize.x - Width) / 2 : 0; }
    }

    /// <summary>
    /// Return the path to the default 3d object file of the current world.
    /// </summary>
    public override string DefaultObjectFile
    {
      get
      {
        // Joins the geometry file type's default path (as a relative path) with the default pole
        // file name.
        return Path.Combine(IOManager.IORegistry[CyFileType.Geometry].DefaultPaths.GetRelativePath(IOManager.IORegistry[CyFileType.Geometry].DefaultPaths.GetDefaultPath()), Strings.strPoleDefaultFile);
      }
    }
	}
}
