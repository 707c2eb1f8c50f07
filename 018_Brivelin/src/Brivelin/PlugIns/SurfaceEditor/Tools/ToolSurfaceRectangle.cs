using System;
using System.Collections.Generic;
using Torvolio.CyCore;

using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PlugIns.SurfaceEditor;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// Rectangle drawing tool; the first two picked points span a rectangle that becomes a surface
	/// on the reference plane.
	/// </summary>
	public class ToolSurfaceRectangle : ToolRectangle
	{
		//Variables
		Plane		referencePlane;
		BaseObject	selTrimLoop;
		SurfaceProperties surfProps;

		/// <summary>
		/// Constructor
		/// </summary>
		public ToolSurfaceRectangle
		(
			Torvolio.CyCore.Document	doc,
			BFoil						foil,
			string						undoText,
			Cursor						cursor
		)
		: base(
			doc,
			foil,
			undoText,
			cursor,
			ExclusiveMode.Edit,
			2,
			RectType.Rectangular
		)
		{
			// This tool can be applied to foil parts in general.
			this.restrictToWorkingPlane = false;

			// Build the default coursor
			this.cursor = new SurfaceCursor(this);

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

		//properties
		public Plane ReferencePlane
		{
			// Stays null until surface data carrying a plane has been received.
			get{ return this.referencePlane; }
		}

		public override BasePropertiesCollList Properties 
		{
			get 
			{ 
				BasePropertiesCollList baseProps = new BasePropertiesCollList();

				baseProps.Add(this.surfProps);

				return baseProps;
			}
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
				if ( this.Points.Count >= 2)
				{					
					Poly3Ex shape = new Poly3Ex();
					
					// Without a reference plane the shape gets no contour.
					if (this.Points != null && this.Points.Count > 1 && referencePlane != ( Plane )null )
					{
						// The rectangle is built from the first two points and oriented by the
						// reference plane normal.
						shape.Contours.Add(Poly3.CreateShapeRectangular( this.Points[0], this.Points[1], referencePlane.Normal ));
					}

					// Now the object
					List<Guid> selectedobjects = new List<Guid>();
					if (this.selTrimLoop != null)
					{
						// The trim loop is passed by its object guid; with none selected the list
						// stays empty.
						selectedobjects.Add(this.selTrimLoop.ObjectGuid);
					}
					Poly3ExList shapes = new Poly3ExList();
					shapes.Add(new Poly3Ex(shape));
	
					SurfaceEditor.InsertSurface(this, shapes, selectedobjects, referencePlane);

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
	}
}
