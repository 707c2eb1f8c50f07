using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Util;
using Torvolio.PlugIns.SurfaceEditor;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// Polygon drawing tool that turns the finished outline into a surface on the reference plane,
	/// optionally tied to a selected trim loop.
	/// </summary>
	public class ToolSurfacePolygon : ToolPolygon
	{
		//Variabes
		BaseObject		selTrimLoop;
		readonly SurfaceProperties surfProps;

		//Constructors
		/// <summary>
		/// Constructor
		/// </summary>
		public ToolSurfacePolygon
		(
			Torvolio.CyCore.Document	doc,
			BFoil						foil,
			string						undoText,
			Cursor						cursor,
			ExclusiveMode				exclusiveMode,
			PolyType					polyType
		)
		: base(
			doc,
			foil,
			undoText,
			cursor,
			exclusiveMode,
			polyType
		)	
		{
			// The tool is not held to the working plane; its plane constraint comes from the
			// surface data received later.
			this.restrictToWorkingPlane = false;

			// If no cursor passed create the default for this tool.
			if (cursor == null)
			{
				this.CreateDefaultCursor(true);
			}

			// Create a surface to assign to the created surface
			BasePropertiesCollList templates = Application.BaseProps.FindBasePropertiesList(typeof(BaseSurface));

			// Without a registered surface template, default surface properties are used;
			// otherwise the first template is used.
			if (templates.Count == 0)
			{
				this.surfProps = new SurfaceProperties();
			}
			else
			{
				this.surfProps = (SurfaceProperties)templates[0];
			}

		}

		/// <summary>
		/// The polygon tool as the plug-in starts it: a closed polygon with the default cursor.
		/// </summary>
		public ToolSurfacePolygon(Torvolio.CyCore.Document doc, BFoil foil, string undoText)
			: this(doc, foil, undoText, null, ExclusiveMode.Edit, PolyType.Polygon)
		{
		}

		//Methods
		public override Tool.Result Finish(bool aborted)
		{
			// Get the base result.
			Tool.Result baseResult = base.Finish(aborted);

			// Only a completed polygon creates the surface; an aborted one returns the base result
			// unchanged.
			if (!aborted)
			{
				// Call the create.
				this.CreateObject();

				// Return that we are done.
				return Tool.Result.IsDone;
			}

			return baseResult;
		}

		/// <summary>
		/// TransferPoints
		/// </summary>
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Add the point first?
			if (ToolStack.Kind(base.TransferPoint(point)) == ( ToolStack.Kind(Tool.Result.IsDone) ) )
			{
				// If we have enoug points add the object and return done
				if ( this.Poly.Points.Count >= 2)
				{
					// A surface is created only once the polygon has at least two points.
					this.CreateObject();

					return Tool.Result.IsDone;
				}								
			}
			return Tool.Result.IsRunning;
		}

		/// <summary>
		/// OnDataReceived of Tool
		/// </summary>
		public override void OnDataReceived(Tool.Result result)
		{
			// Do we have a surface?
			if (resultingObject is ToolSurfaceGroup.Data)
			{
				ToolSurfaceGroup.Data data = resultingObject as ToolSurfaceGroup.Data;

				// If we have a surface set the working plane as the data of this surface.
				if (data.Plane != (Plane)null)
				{
					// The plane and the trim loop are taken over together, and only when the data
					// carries a plane.
					this.referencePlane = data.Plane;
					this.selTrimLoop = data.ObjTrimLoop;
				}

				// If we have set the plane overwrite the last constraint as a new plane constraint based on the surface plane.
				this.ToolConstraintStack.Clear();
				// Clearing first leaves the plane constraint as the only active one.
				this.ToolConstraintStack.Push(new ToolConstraintPlane(this.referencePlane));
			}

			// Pass it on to the standard constructor.
			base.OnDataReceived(result);
		}

		/// <summary>
		///  Creates the surface when the key input finishes the polygon.
		/// </summary>
		public override Result OnKeyDown(
			object sender, System.Windows.Forms.KeyEventArgs e, Torvolio.CyCore.IViewMapGeo viewMap)
		{
			// Pass to the base class
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.IsDone))
			{
				CreateObject();
				return Tool.Result.IsDone;
			}
			return result;
		}

		/// <summary>
		/// CreateObject
		/// </summary>
		void CreateObject()
		{
			// This plane is fitted through the drawn points and compared with the reference plane
			// to orient the outline.
			Plane planePoly = new Plane(this.Poly);
			
			// Reverse the shape if the plane normal directions do not agree 
			if ( !referencePlane.Normal.NearEqual( planePoly.Normal ) )
				this.Poly.Revert();

			// Now the object
			List<Guid> selectedobjects = new List<Guid>();
			// The trim loop is passed by its object guid; with none selected the list stays empty.
			if (this.selTrimLoop != null)
			{
				selectedobjects.Add(this.selTrimLoop.ObjectGuid);
			}

            Poly3ExList shapeShapes = new Poly3ExList();
            // If the polygon is not wound clockwise, set the winding on a converted copy
            if (this.Poly.Winding != WindingRule.Clockwise)
            {
                Poly3 poly = new Poly3(this.Poly);
                poly.Winding = WindingRule.Clockwise;
            }
            shapeShapes.Add(new Poly3Ex(this.Poly));

			SurfaceEditor.InsertSurface(this, shapeShapes, selectedobjects, referencePlane);
		}

		/// <summary>
		/// Properties this tool assigns to the surface it creates.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				// A new list on each call, holding the properties chosen in the constructor.
				BasePropertiesCollList baseProps = new BasePropertiesCollList();

				baseProps.Add(this.surfProps);
				
				return baseProps;
			}
		}
	}
}
