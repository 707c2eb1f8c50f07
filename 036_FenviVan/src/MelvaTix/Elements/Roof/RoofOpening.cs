using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using System;
using System.Collections;
using System.Collections.Generic;

namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Roof opening: Opening in a roof.
	/// </summary>
	[Serializable]
	public class RoofOpening : AECRoofPartialElement
	{
		#region Constructors

		/// <summary>
		/// Creates a new 'RoofOpening'.
		/// </summary>
		/// <param name="doc">Document.</param>
		public RoofOpening(Torvolio.CyCore.Document doc, RoofOpeningProperties props)
			: base(doc)
		{
			// The properties object is stored in the element's property collection; OpeningProps
			// later finds it by type, so this instance must be a RoofOpeningProperties.
			this.objectProps.Add(props);
		}

		/// <summary>
		/// Copy-Constructor.
		/// </summary>
		/// <param name="src">Source.</param>
		public RoofOpening(RoofOpening src) : base(src)
		{
		}
		#endregion

		#region Serialization

		/// <summary>
		/// Constructor for deserialization handling.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		public RoofOpening(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Returns the serialization information for the given instance.
		/// </summary>
		/// <param name="info">Target data.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// No extra fields are written here; the opening's contour is serialized by
			// RoofOpeningProperties.
			base.GetObjectData(info, context);
		}
		#endregion

		#region Public Functions

		public override Object Clone()
		{
			// A clone is a new element, so it gets a new identity Guid; CloneUndo below keeps the
			// original Guid so undo can restore the same object.
			RoofOpening result = new RoofOpening(this);
			result.objectGuid = Guid.NewGuid();
			return result;
		}

		public override Object CloneUndo()
		{
			// The Guid is not renewed, because the undo copy must stand for the same element.
			RoofOpening result = new RoofOpening(this);
			return result;
		}

		/// <summary>
		/// Bereitet den Einstellungsdialog zum Bearbeiten des Astobjektes vor.
		/// </summary>
		/// <param name="args"></param>
		/// <returns></returns>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			args.PageDialog.Text = ResourceHelper.GetString("strRoofOpening");
			// The return value of AddDialogPages is returned as the IList of pages; the three
			// Override settings below make this page dialog handle data, defaults and preview
			// events itself.
			IList arl = this.AddDialogPages(args);

			args.PageDialog.DataEventHandling = PageEventHandlingType.Override;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Override;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.Override;

			return (arl);
		}


		/// <summary>
		/// Berechnung der aus Sicht der Z-Achse Vertikalen-Projections-Polygons des Eingabe Poly3 im Glabalen-KOS.
		/// </summary>
		/// <param name="poly">Der umzurechnende Poly3</param>
		/// <param name="m34">Im Relation zum Globalen-KOS</param>
		/// <returns>Eine Poly3, deren Vertices im Globalen-KOS aufgefasst sind. wichtig:wird nur bei sicher zu berechnenden vertikalen projection benutzt.(Der Tri-punkt ist im Poly3 enthaltlich) ansonsten wird "null" gegeben.</returns>
		public Poly3 CalcVertialProjectionPolygon(Poly3 poly, Matrix34 m34)
		{
			try
			{
				Poly3 result = new Poly3();
				// The local Z axis of the crease is turned into world coordinates without
				// normalizing; it serves as the normal of the plane the contour points are
				// projected onto.
				Vector3 p3 = m34.MultNormalNotNormalize(new Vector3(0, 0, 1));
				foreach (Vector3 p in poly.Points)
				{
					// Points with no result from the projection are dropped, so the polygon can
					// have fewer points than the input.
					Vector3 pWorld = Vector3.PiercingVertialWidthPlane(p, m34.Origin, p3);
					if (pWorld != null)
					{
						result.Points.Add(pWorld);
					}
				}
				// Duplicates are removed before collinear points, so that repeated points do not
				// count as extra vertices when unneeded points are detected.
				result.RemoveDuplicates();
				result.RemoveUnnecessaryPoints();
				return (result);
			}
			catch
			{
				// Any failure yields null instead of an exception; callers must handle a null
				// polygon.
				return null;
			}
		}

		/// <summary>
		/// Construction of the solid.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			try
			{
				if (this.visualizationObject != null)
				{
					// The cached visualization object is disposed first, so the view is rebuilt
					// from the new solid.
					this.DisposeVisualizationObject(false);
				}

				base.ClearSolidGeometry();

				RoofOpeningProperties ropeProp = this.OpeningProps;

				// Fewer than three contour points cannot bound an area, so no solid is built and
				// the element stays empty.
				if (ropeProp.ConturPolygon.Points.Count > 2)
				{
					// Transformation matrix für darüber liegende Aufsparrung holen
					BaseRoofCrease baseRC;
					// The opening must lie below a BaseRoofCrease; its global matrix places the
					// opening on the roof plane.
					baseRC = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
					Matrix34 m34 = baseRC.GetGlobalMatrix();
					if (m34 == null)
					{
						return;
					}

					// The element's transformation follows the crease, so the opening moves with
					// its roof surface.
					this.Transformation.Matrix.CopyValuesFrom(m34);

					// Volumen erzeugen primitiv
					Poly3 VolPoly = this.CalcVertialProjectionPolygon(ropeProp.ConturPolygon, m34);

					// The solid is only 0.01 thick in Z: a thin plate on the roof plane, enough to
					// mark the opening as a solid.
					Vector3 pathVector = new Vector3(0, 0, 0.01);
					Solid o = new Solid();
					o.Sweep(VolPoly, pathVector);
					this.solids.Add(o);
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Re-Initialisierung der Delegates
		/// </summary>
		/// <param name="reason">Grund für das Initialisieren</param>
		/// <seealso cref="Torvolio.CyAEC.Elements.TreeMutationReason"/>
		public override void InitDelegates(Torvolio.CaltaRa.Elements.TreeMutationReason reason)
		{
			// When the roof acts as the root for delegates, the base initialization is skipped.
			if (!BaseRoofShape.InitDelegatesWithRoofAsRoot(true, this, reason))
			{
				base.InitDelegates(reason);
			}
		}

		public override void Insert2DRep(Torvolio.CyCore.ViewMan2D viewMan)
		{
			try
			{
				if (this.solids == null || this.solids.Count < 1)
				{
					return;
				}

				// Without contour points there is nothing to draw in the top view.
				if (this.OpeningProps.ConturPolygon.PointCount < 1)
				{
					return;
				}

				if (viewMan is Torvolio.CyCore.ViewManTopView)
				{
					viewMan.InsertPoly3(this, this.OpeningProps.ConturPolygon, new Torvolio.CyGUI.Drawing.LineProperties(), new Torvolio.CyCore.Hatchures.HatchFillProperties(), Torvolio.CyCore.V2D.V2DObjectBehaviorFlags.Displayable | Torvolio.CyCore.V2D.V2DObjectBehaviorFlags.Printable);
					// Schraffierung
					Torvolio.CyGUI.Drawing.LineProperties lineProps = new Torvolio.CyGUI.Drawing.LineProperties();
					lineProps.Width = 0.5f;
					lineProps.LineColor = System.Drawing.Color.DarkGray;

					try
					{
						Poly2 pp = new Poly2(this.OpeningProps.ConturPolygon, Torvolio.CyMath.Util.AxisType.XY);
						// The offset contour, moved 0.05 parallel to its edges, is drawn as a thin
						// gray second line inside or outside the outline depending on its
						// orientation.
						pp.MoveEdgesParallel(-0.05);

						// Errors from the offset are ignored, so a degenerate contour still shows
						// its outline.
						viewMan.InsertPoly2(this, pp, lineProps, new Torvolio.CyCore.Hatchures.HatchFillProperties(), Torvolio.CyCore.V2D.V2DObjectBehaviorFlags.Displayable | Torvolio.CyCore.V2D.V2DObjectBehaviorFlags.Printable);
					}
					catch
					{
					}
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Inserts the 3D representation into the 3D view.
		/// </summary>
		/// <param name="viewMan">View manager for 3D representation.</param>
		public override void Insert3DRep(Torvolio.CyCore.ViewMan3D viewMan)
		{
			// Without a solid there is no 3D representation, so the base class is not called.
			if (this.solids == null || this.solids.Count < 1)
			{
				return;
			}

			base.Insert3DRep(viewMan);
		}

		public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
		{
			Torvolio.CyVisu.Public.ISceneNode opiResult = base.GetVisualizationObject();
			// The opening is shown transparent, so the roof beneath it stays visible.
			opiResult.Transparent = true;
			return opiResult;
		}

		/// <summary>
		/// Kann das Objekt modifiziert w.?
		/// </summary>
		/// <param name="modification">Modification type</param>
		/// <returns></returns>
		public override Boolean IsMutableBy(Torvolio.CyCore.Modifications modification)
		{
			// Only object-level modifications are allowed; every other modification type is
			// refused.
			if (FlagSet.AnyFlagsSet(modification, Torvolio.CyCore.Modifications.Delete))
				return true;

			return false;
		}
		#endregion

		#region Public Properties

		public RoofOpeningProperties OpeningProps
		{
			get
			{
				// Returns null if no RoofOpeningProperties is held in the property collection.
				return this.objectProps.GetTypedObject(typeof(RoofOpeningProperties)) as RoofOpeningProperties;
			}
		}

		#endregion
	}
}
