/*
 * A wall that hosts a facade grid. When the document holds an object whose guid matches gridGuid,
 * the wall's own 2D base drawing is skipped and its 3D node is hidden. Front-view queries go to
 * the first child that implements IFrontViewRepresentable; without one, they return empty results.
 * gridGuid is written from object version 4 onwards.
 */
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyAEC.Elements.Wall.FacadeGrid;
using Brivelin.CyAEC.Model;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.Snap;
using Brivelin.CyCore.V2D;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Properties;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Elements.Descents.Common;
using Brivelin.CyPlugIn;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Undo;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace Brivelin.CyAEC.Elements
{
	[Serializable]
	public class FacadeWall : BaseWall, IFrontViewRepresentable
	{
		#region constructor
		public FacadeWall(Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul, IList propsList)
			: base(doc, parentNode, p1, p2, ll, ul, propsList)
		{
		}

	    public FacadeWall(FacadeWall source):base(source)
		{
		}
		#endregion

		#region serialization

	    protected FacadeWall(SerializationInfo v, StreamingContext c): base(v, c)
		{
			// Streams of version 3 or lower carry no gridGuid, so it stays Guid.Empty.
			if(this.ObjectVersion > 3)
			{
				gridGuid = (Guid) v.GetValue("gridGuid", typeof(Guid)); 
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// The base drawing appears only when no grid object with gridGuid exists.
			if(Document.FindBaseObjectByGuid(gridGuid) == null)
			{
				base.Insert2DRep(viewMan);
			}
			// A center line of zero length stops here, before any top-view lines are drawn.
			if(centerLine.p1.GetDistanceTo(centerLine.p2).NearZero())
			{
				return;
			}
			//Wenn die Wand in der Draufsicht dargestellt wird, die beiden Querschnittslinien einzeichnen.
			if(viewMan is ViewManTopView)
			{
				// The center line is movable and is left out of the extents calculation.
				viewMan.InsertLineSegment(this, centerLine.p1, centerLine.p2, LineProperties.Empty, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.ExcludeFromExtentsCalculationFlag);

				LineProperties wallSectionLine = new LineProperties();
				wallSectionLine.PenStyle = PenStyle.DashLine;

				// Segments of sides 0 and 2 are drawn dashed and not editable; segments with equal
				// end points are skipped.
				foreach(Wall.WallSegment s in this.wallSides[0].Segments)
				{
					if(!s.p1.NearEqual(s.p2))
					{
						viewMan.InsertLineSegment(this, s.p1, s.p2, wallSectionLine, V2DObjectBehaviorFlags.NonEditable);
					}
				}

				foreach(Wall.WallSegment s in this.wallSides[2].Segments)
				{
					if(!s.p1.NearEqual(s.p2))
					{
						viewMan.InsertLineSegment(this, s.p1, s.p2, wallSectionLine, V2DObjectBehaviorFlags.NonEditable);
					}
				}
			}
		}

		public override ISceneNode GetVisualizationObject()
		{
			ISceneNode sceneNode = base.GetVisualizationObject();
			// The setter ignores its value, so this always sets transparency to true.
			TransparentVisualization = true;
			// Visible only while the linked grid object is missing from the document.
			sceneNode.Visible = (this.Document.FindBaseObjectByGuid(this.gridGuid) == null);
			return sceneNode;
		}

		public override object Clone()
		{
			FacadeWall wall = new FacadeWall(this);
			wall.objectGuid = Guid.NewGuid();
			// The clone gets a new guid but keeps the grid link; its materials are cloned or
			// instantiated and written into its own visualization list.
			wall.gridGuid = this.gridGuid;
			wall.Props.Materials.CloneOrInstantiateVisuMaterials();
			wall.Props.Materials.UpdateVisuMaterials(wall.visualizationMaterials);
			return wall;
		}

		public override object CloneUndo()
		{
			// The undo copy keeps the original guid.
			return new FacadeWall(this);
		}

		#endregion

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch(nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString("strFacadeWallSingular");

				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strFacadeWallPlural");

				case TypeNameCase.Genitive:
					return ResourceHelper.GetString("strFacadeWallGenitive");

				default:
					return base.GetTypeName(nameCase);
			}
		}
	
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// Null arguments give no pages.
			if(args == null)
			{
				return null;
			}
			args.PageDialog.Text = ResourceHelper.GetString("strFacadeWallSingular");
			IList dia = AddDialogPages(args);

			args.PageDialog.DataEventHandling = PageEventHandlingType.CreateData;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.ModifyData | PageEventHandlingType.PreCreateData;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;

			return dia;
		}

	    public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Version 4 is written, which matches the > 3 check when reading.
			ObjectVersion = 4;
			base.GetObjectData(info, context);
			info.AddValue("gridGuid", gridGuid);
		}

		public override bool IsInsertionWall
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Eigentlicher Wandtyp ist hier (verborgen) ein 'FacadeWallGridProperties'
		/// </summary>
		public FacadeWallGridProperties FacadeProps
		{
			get
			{
				// Returns null when the properties are not a FacadeWallGridProperties.
				return Props.GetTypedObject(typeof(FacadeWallGridProperties), true) as FacadeWallGridProperties;
			}
		}

		public IFrontViewRepresentable FassadeElement
		{
			get
			{
				// Searched again on every access; the members below call it more than once each.
				return Children
					.Cast<IAECElement>()
					.Where(child => child is IFrontViewRepresentable)
					.Cast<IFrontViewRepresentable>()
					.FirstOrDefault();

			}
		}

		public override bool TransparentVisualization
		{
			get
			{ return base.TransparentVisualization; }
			// Any value assigned here becomes true.
			set
			{ base.TransparentVisualization = true; }
		}

		public List<FrontViewDisplayItem> GetDisplayList(ViewManFrontView viewMan)
		{
			if (FassadeElement == null)
				return new List<FrontViewDisplayItem>();
			return FassadeElement.GetDisplayList(viewMan);
		}

		public BBox3 DisplaySize 
		{
			get
			{
				return FassadeElement == null ? new BBox3() : FassadeElement.DisplaySize;
			}
		}

		public List<MeasureDisplayItem> MeasureDisplayList	
		{
			get
			{
				return FassadeElement == null ? new List<MeasureDisplayItem>() : FassadeElement.MeasureDisplayList;
			}
		}

		public BaseObject InsertionObject
		{
			// Falls back to this wall when there is no child or the child returns null; without a
			// child the setter does nothing.
			get { return FassadeElement == null ? (BaseObject) this : (FassadeElement.InsertionObject ?? this); }
			set { if (FassadeElement != null) FassadeElement.InsertionObject = value; }
		}

		/// <summary>
		/// Name der Ansicht im Planeditor
		/// </summary>
		public string PlaneName
		{
			get
			{
				// Uses the type name when ObjectName is empty.
				return string.IsNullOrEmpty(Props.ObjectName) ? ResourceHelper.GetString("strFacadeWallSingular") : Props.ObjectName;
			}
		}

		public BViewFront2D ViewFoil { get; set; }

		/// <summary>
		/// Stays Empty until set, and is looked up in the document with FindBaseObjectByGuid.
		/// </summary>
		private Guid gridGuid = Guid.Empty;
		public Guid GridGuid
		{ get { return gridGuid; } set { gridGuid = value; } }
	}
}
