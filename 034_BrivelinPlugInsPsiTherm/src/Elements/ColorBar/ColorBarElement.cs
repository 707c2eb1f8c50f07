/*
 * Draws a colour legend for a thermal plot as a rectangle centred on the element's transformation
 * origin, sized by the first ColorBarProperties attached to it. Insert2DRep draws only when the
 * element's view-specific flag matches the view and the detail found on the same foil has
 * DrawColorBar set. InsertColorFill then stacks 50 coloured bands and InsertScaleLabels writes
 * value texts along the right edge. Both take their range from the detail's heat-flow plot when
 * DrawHeatFlow is set; otherwise they use ownPlot, falling back to the detail's FEM plot. The box
 * from GetBoxPoly3 also drives toggle offsets, the picking outline, resize data and drag points,
 * and Resize writes the new size back into the properties.
 */
namespace Brivelin.PlugIns.PsiTherm.Elements.ColorBar
{
	using System;
	using System.Windows.Forms;

	using Torvolio.CyCore;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyMath.Collections;

	using Torvolio.CyGUI.Drawing;
	using Torvolio.PrilaZo;
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;

	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.V2D;
	using Torvolio.CyCore.Dragging;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyCore.Text;
	using ResourceHelper = Brivelin.PlugIns.PsiTherm.ResourceHelper;


	[Serializable]
	public class ColorBarElement : AECElement, IToggleOffsetProvider, IPsiThermElement, IResizableObject
	{
		/// <summary>
		/// Sets drawing priority 16 and attaches a clone of the passed properties rather than the
		/// caller's instance, so later edits to either side stay separate.
		/// </summary>
		public ColorBarElement( Document doc, ColorBarProperties properties )
			: base(doc)
		{
			base.DrawingPriority = 16;

			base.Properties.Add( properties.Clone() as ColorBarProperties );
		}

		public ColorBarElement(ColorBarElement source)
			: base(source)
		{
		}

		protected ColorBarElement( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
			: base(info,context)
		{
		}

		public PsiDetailElement ParentObj
		{
			// The backing field is typed BaseObject, so this returns null when the stored parent
			// is not a PsiDetailElement.
			get { return parentObj as PsiDetailElement; }
			set { parentObj = value as BaseObject; }
		}

		public DraraLio.Fem2DHeat.Plot.PlotElementList OwnPlot
		{
			get { return ownPlot; }
			set { ownPlot = value; }
		}

		public Vector3 Position { get { return this.transformation.Matrix.Origin; } }

		Vector3 Pos { get { return this.transformation.Matrix.Origin; } }


		/// <summary>
		/// Unlike CloneUndo, a clone gets a fresh objectGuid so it counts as a separate object.
		/// </summary>
		public override System.Object Clone()
		{
			ColorBarElement x = new ColorBarElement(this);
			x.objectGuid = Guid.NewGuid();
			return x;
		}


		/// <summary>
		/// Adds the vector from each corner to the box centre, in corner order. Example: with Width
		/// 4, Height 10 and origin (0,0), Mid is (0,0) and the offsets are (2,-5), (2,5), (-2,5),
		/// (-2,-5). When the element has no properties the box is empty and nothing is added, yet
		/// true is still returned.
		/// </summary>
		public override bool AddToggleOffsets( Vector3List toggleOffsets, Modifications modification )
		{
			Poly3 PolyBox = GetBoxPoly3();
			if (PolyBox != null)
			{
				if (PolyBox.Points.Count == 4)
				{
					Vector3 P1 = PolyBox.Points[0];
					Vector3 P2 = PolyBox.Points[1];
					Vector3 P3 = PolyBox.Points[2];
					Vector3 P4 = PolyBox.Points[3];

					Vector3 Mid = 0.5 * (P1 + P3);
					
					toggleOffsets.Add(Mid - P1);
					toggleOffsets.Add(Mid - P2);
					toggleOffsets.Add(Mid - P3);
					toggleOffsets.Add(Mid - P4);
				}
			}
			return true;
		}

		/// <summary>
		/// Corners run top-left, bottom-left, bottom-right, top-right at z = 0 around the origin.
		/// Example: Width 4, Height 10 at (1,1) gives (-1,6), (-1,-4), (3,-4), (3,6). Returns an
		/// empty polygon when no ColorBarProperties are attached.
		/// </summary>
		public Poly3 GetBoxPoly3()
		{
			Poly3 poly = new Poly3();

			ColorBarProperties F = ColorBarProps;
			if (F != null)
			{
				double dxHalf = F.Width * 0.5;
				double dyHalf = F.Height * 0.5;

				Vector3 P1 = new Vector3(Pos.x - dxHalf, Pos.y + dyHalf, 0.0);
				Vector3 P2 = new Vector3(Pos.x - dxHalf, Pos.y - dyHalf, 0.0);
				Vector3 P3 = new Vector3(Pos.x + dxHalf, Pos.y - dyHalf, 0.0);
				Vector3 P4 = new Vector3(Pos.x + dxHalf, Pos.y + dyHalf, 0.0);
									

				poly.Points.Add(P1);
				poly.Points.Add(P2);
				poly.Points.Add(P3);
				poly.Points.Add(P4);
			}

			return poly;
		}

		public override void TransformToggleOffset( Vector3 toggleOffset )
		{
			base.TransformToggleOffset(toggleOffset);
		}

		/// <summary>
		/// Refuses any modification that carries a Rotate or Transform flag, so the bar stays
		/// axis-aligned; every other modification is accepted.
		/// </summary>
		public override Boolean IsMutableBy( Modifications modification )
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.Rotate|
											Modifications.Transform))
				return false;
			return true;
		}

		public override void UpdateModified( BaseObjectEventArgs eventArgs )
		{
		}

		/// <summary>
		/// Only x and y of the translation are added to Pos, so the bar stays in its drawing plane.
		/// </summary>
		public override void Move( Vector3 translation, bool createUndoEntry )
		{
			base.Move(translation, createUndoEntry);
			Pos.x += translation.x;
			Pos.y += translation.y;
		}

		public override void Transform( Matrix4 matrix, bool createUndoEntry )
		{
		}

		/// <summary>
		/// Each early exit draws an unfilled frame instead of colour, so the bar stays visible
		/// before any calculation has run or when the range is zero.
		/// </summary>
		private void InsertColorFill( ViewMan2D viewMan )
		{
			ColorBarProperties props = ColorBarProps;

			Vector2 upperLeft = new Vector2(Pos.x - props.Width * 0.5, Pos.y + props.Height * 0.5);

			PsiDetailElement detail = PsiDetailElement.Find(this.Foil);
			if (detail == null && ownPlot == null)
			{
				InsertEmptyFrame(viewMan, props, upperLeft);
				return ;
			}
			if (detail.PsiProps.DrawHeatFlow)
			{
				DraraLio.Fem2DHeat.Plot.PlotHeatFlow psiFlowPlot = detail.GetFlowPlot();
				if (psiFlowPlot == null)
				{
					//	noch nicht berechnet
					InsertEmptyFrame(viewMan, props, upperLeft);
					return ;
				}
				// Ranges below 0.0001 are treated as empty because the step sizes below are
				// derived by dividing by the band count.
				double flowRange = psiFlowPlot.maxT - psiFlowPlot.minT;
				if (Math.Abs(flowRange) < 0.0001)
				{
					//	Division durch 0
					InsertEmptyFrame(viewMan, props, upperLeft);
					return ;
				}
				// Example: maxT 20, minT 0 and Height 10 give a value step of 0.4 and a height
				// step of 0.2. The first band spans y from upperLeft.y down to upperLeft.y - 0.2
				// and is coloured for 19.8, the middle of its slice.
				long flowSteps = 50;
				double flowValueStep = flowRange / flowSteps;
				double flowHeightStep = props.Height / flowSteps;
				float flowValue = psiFlowPlot.maxT - (float)(0.5 * flowValueStep);
				//
				//	Alle Füllelemente
				//
				V2DObjectList flowObjects = new V2DObjectList();
				for (int I=1 ; I<=flowSteps ; ++(I))
				{
					Poly2 band = new Poly2();
					band.Points.Add(new Vector2(upperLeft.x, upperLeft.y - flowHeightStep * (I-1)));
					band.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y - flowHeightStep * (I-1)));
					band.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y - flowHeightStep * (I)));
					band.Points.Add(new Vector2(upperLeft.x, upperLeft.y - flowHeightStep * (I)));
					band.Closed = true;

					System.Drawing.Color bandColor = psiFlowPlot.CalcColor(flowValue);
					flowValue -= (float) flowValueStep;

					LineProperties lineProps = new LineProperties();
					// The band outline is left empty so that only the fill colour shows.
					lineProps.LineColor = System.Drawing.Color.Empty;
					lineProps.LineStyle = LineStyle.Default;
					lineProps.FillProperties = new FillProperties();
					lineProps.FillProperties.FillColor = bandColor;
					lineProps.FillProperties.FillStyle = FillStyle.Fill;

					V2DPolygon polygon = new V2DPolygon(band, lineProps.FillProperties, lineProps, V2DObjectBehaviorFlags.Selectable|V2DObjectBehaviorFlags.AdaptColor);
					flowObjects.Add( polygon);
				}
				viewMan.InsertV2DObjectList( this, flowObjects );
				return ;
			}

			// ownPlot takes priority over the detail's FEM plot when it is set.
			DraraLio.Fem2DHeat.Plot.PlotElementList plot = ownPlot;
			if (plot == null && detail != null)
			{
				plot = detail.GetFemPlot();
			}
			if (plot == null)
			{
				//	noch nicht berechnet
				InsertEmptyFrame(viewMan, props, upperLeft);
				return ;
			}

			double valueStep = Math.Max(0.001, props.TextStepKelvin);
			double range = (plot.maxT - plot.minT);
			if (Math.Abs(range) < 0.0001)
			{
				//	Division durch 0
				InsertEmptyFrame(viewMan, props, upperLeft);
				return ;
			}
			// Uses the same 50 equal bands as the heat-flow branch, with colours sampled at the
			// middle of each value slice, counting down from maxT.
			long dadget = 50;
			valueStep = range / dadget;
			double heightStep = props.Height / dadget;
			float currentValue = plot.maxT - (float)(0.5 * valueStep);
			//
			//	Alle Füllelemente
			//
			V2DObjectList objects = new V2DObjectList();
			for (int I=1 ; I<=dadget ; ++(I))
			{
				Poly2 band = new Poly2();
				band.Points.Add(new Vector2(upperLeft.x, upperLeft.y - heightStep * (I-1)));
				band.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y - heightStep * (I-1)));
				band.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y - heightStep * (I)));
				band.Points.Add(new Vector2(upperLeft.x, upperLeft.y - heightStep * (I)));
				band.Closed = true;

				System.Drawing.Color bandColor = plot.CalcColor(currentValue);
				currentValue -= (float) valueStep;

				LineProperties lineProps = new LineProperties();
				lineProps.LineColor = System.Drawing.Color.Empty;
				lineProps.LineStyle = LineStyle.Default;
				lineProps.FillProperties = new FillProperties();
				lineProps.FillProperties.FillColor = bandColor;
				lineProps.FillProperties.FillStyle = FillStyle.Fill;

				V2DPolygon polygon = new V2DPolygon(band, lineProps.FillProperties, lineProps, V2DObjectBehaviorFlags.Selectable|V2DObjectBehaviorFlags.AdaptColor);
				objects.Add( polygon);
			}
			viewMan.InsertV2DObjectList( this, objects );
		}
			
		/// <summary>
		/// Outlines the whole bar area with a clear fill, using the same upper-left anchor as the
		/// coloured bands.
		/// </summary>
		private void InsertEmptyFrame( ViewMan2D viewMan, ColorBarProperties props, Vector2 upperLeft)
		{
			Poly2 frame = new Poly2();
			frame.Points.Add(new Vector2(upperLeft.x, upperLeft.y));
			frame.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y));
			frame.Points.Add(new Vector2(upperLeft.x+props.Width, upperLeft.y - props.Height));
			frame.Points.Add(new Vector2(upperLeft.x, upperLeft.y - props.Height));
			frame.Closed = true;

			LineProperties lineProps = new LineProperties();
			lineProps.FillProperties = new FillProperties();
			lineProps.FillProperties.FillStyle = FillStyle.Clear;

			V2DPolygon polygon = new V2DPolygon(frame, lineProps.FillProperties, lineProps, V2DObjectBehaviorFlags.Selectable|V2DObjectBehaviorFlags.AdaptColor);
			viewMan.InsertV2DObject( this, polygon );
		}

		/// <summary>
		/// Picks the same plot source as InsertColorFill, so labels and bands describe the same
		/// range.
		/// </summary>
		private void InsertScaleLabels( ViewMan2D viewMan )
		{
			PsiDetailElement detail = PsiDetailElement.Find(this.Foil);
			if (detail == null && ownPlot == null)
				return ;

			ColorBarProperties props = ColorBarProps;

			if (detail.PsiProps.DrawHeatFlow)
			{
				DraraLio.Fem2DHeat.Plot.PlotHeatFlow flowPlot = detail.GetFlowPlot();
				if (flowPlot == null)
				{
					//	noch nicht berechnet
					return ;
				}
				double flowRange = flowPlot.maxT - flowPlot.minT;
				// A label count below 1 is raised to 1, which keeps the division defined. Example:
				// range 30 with 3 steps gives a step of 10.
				long dxCntStepFlow = Math.Max(1, props.TextCntStepFlow);
				double flowStep = flowRange / dxCntStepFlow;
				// The format string is fetched by key and receives the rounded value as argument
				// {0}.
				String flowFormat = A.ZT.L(69615);
				InsertLabelTexts(viewMan, props, flowStep, dxCntStepFlow, flowPlot.maxT, flowFormat);
				
				return ;
			}

			DraraLio.Fem2DHeat.Plot.PlotElementList plot = ownPlot;
			if (plot == null && detail != null)
			{
				plot = detail.GetFemPlot();
			}
			if (plot == null)
			{
				//	noch nicht berechnet
				return ;
			}

			// The label count is range divided by TextStepKelvin (at least 0.001), clamped to
			// 5..35, and the step is then recomputed so the labels span the full range. Example:
			// range 20 with a step of 2 gives 10 intervals of 2; a step of 0.1 gives 200, clamped
			// to 35; range 3 with a step of 1 gives 3, raised to 5.
			double step = Math.Max(0.001, props.TextStepKelvin);
			double range = (plot.maxT - plot.minT);
			long count = (long) (range / step);
			if (count > 35)
				count = 35;
			if (count < 5)
				count = 5;
			double startValue = plot.maxT;
			step = range / count;
			String format = A.ZT.L(55075);
			InsertLabelTexts(viewMan, props, step, count, startValue, format);
		}

		/// <summary>
		/// Writes count + 1 labels from the top edge down to the bottom edge, at x = Pos.x +
		/// Width/2. Each label is left-aligned, so it starts at the bar's right edge. Values are
		/// rounded to one decimal before formatting. Example: count 10, step 2, start 20 gives 20,
		/// 18, …, 0. Returns the value after the last label, start − (count + 1)·step.
		/// </summary>
		private double InsertLabelTexts(ViewMan2D viewMan, ColorBarProperties props, double valueStep, long count, double currentValue, String format)
		{
			double heightStep = props.Height / count;
			Vector2 topCenter = new Vector2(Pos.x + 0.5 * props.Width, Pos.y + props.Height * 0.5);
			V2DObjectList objects = new V2DObjectList();
			for (int I=0 ; I<=count ; ++(I))
			{
				double y = topCenter.y - heightStep * (I);

				TextProperties textProps = new TextProperties(typeof(ColorBarElement), 0);
				textProps.Text = String.Format(format, Math.Round(currentValue, 1).ToString());
				int alignLeft = 1;
				if (alignLeft != 0)
				{
					textProps.TextData.HAlign = HAlignment.Left;
					textProps.TextData.VAlign = VAlignment.Base;
				}
				else
				{
					textProps.TextData.HAlign = HAlignment.Right;
					textProps.TextData.VAlign = VAlignment.Base;
				}
				textProps.TextData.Scaled = true;
				double textHeight = props.TextHeight;
				double textWidth = textHeight * 3;

				Vector3 position = new Vector3(topCenter.x, y, 0);
				viewMan.InsertText(this, position, textProps, textHeight, textWidth, V2DObjectBehaviorFlags.Selectable|V2DObjectBehaviorFlags.AdaptColor);
				
				currentValue -= valueStep;
			}

			viewMan.InsertV2DObjectList( this, objects );

			return currentValue;
		}

		public override void Insert2DRep( ViewMan2D viewMan )
		{
			try
			{
				base.Insert2DRep(viewMan);

				// A view that prefers view-specific elements draws only view-specific ones, and
				// any other view draws only the rest.
				if (viewMan.PrefersViewSpecific)
				{
					if (!this.IsViewSpecific)
						return ;
				}
				else
				{
					if (this.IsViewSpecific)
						return ;
				}
				PsiDetailElement P = PsiDetailElement.Find(this.Foil);
				if (P == null || P.PsiProps == null || !P.PsiProps.DrawColorBar)
				{
					return ;
				}

				// The fill is inserted before the labels, so the labels come after the bands in
				// the view's object order.
				InsertColorFill(viewMan);
				InsertScaleLabels(viewMan);
			}
			catch (Exception S)
			{
				Logging.Log( this, S.StackTrace, LoggingType.Error);
			}
		}

		public override void Insert3DRep( ViewMan3D viewMan )
		{
			return ;
		}

		public override Poly2 GetPoly2D( ViewMan2D viewMan )
		{
			try
			{
				// Section views get an empty outline; every other view gets the closed rectangle
				// from GetBoxPoly3, and any failure also yields an empty outline.
				if (!(viewMan is ViewManSection))
				{
					return new Poly2(GetBoxPoly3()) {Closed = true};
				}
				else
					return new Poly2();
			}
			catch
			{
				return new Poly2();
			}
		}

		//
		//	Undoation
		//
		#region Undo-Support
		public override System.Object CloneUndo()
		{
			// Keeps the copy constructor's state without assigning a new guid, so the undo copy
			// stands for the same object.
			return new ColorBarElement(this);
		}


		public override System.Collections.IList PreparePageDialog( CyDialogPageArgs args )
		{
			// Returns null without adding pages when no dialog is supplied. The dialog title is
			// taken from the resource string for the key, and data events go to the parent.
			if( args.PageDialog == null )
				return null;

            args.PageDialog.Text = ResourceHelper.GetString(A.ZT.L(4143));
			System.Collections.IList result = this.AddDialogPages( args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.SendAllEventsToParent;
			return result;
		}

		//
		//	Serialisation & Deserialisation
		//
		public override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			// Version 1 is set before base serialization, so that value is what gets written.
			this.ObjectVersion = 1;
			base.GetObjectData(info, context);
		}
		#endregion

		#region IPsiThermElement Member

		public bool IsPartOfPsiTherm { get { return true; } }

		/// <summary>
		/// Always false, so changes to the bar never require a new calculation.
		/// </summary>
		public bool NewCalculationIsNecessary { get { return false; } }

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences ();
			// Re-links the parent by searching the element's own foil, so ParentObj is null when
			// the foil holds no detail.
			ParentObj = PsiDetailElement.Find(this.Foil);
		}

		#endregion
		//
		//	Find-Funktion
		//
		public static ColorBarElement Find( BaseObjectCollList list )
		{
			if( list == null ) return null;

			ColorBarElement result = null;
			IIBaseObjectEnumerator objectEnum = list.GetEnumerator();
	
			Boolean bFind=false;
			while( objectEnum.MoveNext() )
			{
				bFind = (((BaseObject)objectEnum.Current) is ColorBarElement);
				result = ((BaseObject)objectEnum.Current) as ColorBarElement;
				if (bFind)
					break;
			}
			return result;
		}

		public static ColorBarElement Find( BFoil foil )
		{
			// Any exception, including one from a null foil, is swallowed and reported as null.
			try
			{
				return Find(foil.BaseObjectList);
			}
			catch{}
			return null;
		}


		private BaseObject parentObj = null;
		
		//	temporare OVerride-Einstellung, falls von Außen Farben 
		//	vorgegegeben sind
		private DraraLio.Fem2DHeat.Plot.PlotElementList ownPlot = null;

		/// <summary>
		/// Scans the attached properties and returns the first ColorBarProperties, or null when
		/// none is attached; callers that size or draw the bar depend on it.
		/// </summary>
		public ColorBarProperties ColorBarProps
		{
			get
			{
				IBasePropertiesEnumerator enumerator = base.Properties.GetEnumerator();
				
				while( enumerator.MoveNext() )
				{
					var elm = enumerator.Current;
					if (elm is ColorBarProperties)
						return elm as ColorBarProperties;
				}
				return null;
			}
		}
	
        #region Resize

        /// <summary>
        /// Any kind of resizing is allowed
        /// </summary>
        public bool CanDoModification(ResizeModifications modification)
        {
            return true;
        }

        public IGeo3D ResizeData
        {
            get
            {
                // Returns a fresh rectangle each time, built from the current width, height and
                // origin.
                return GetBoxPoly3();
            }
        }

        public Plane ResizePlane
        {
            get
            {
                // The resize plane is the XY plane through the element origin, matching the z = 0
                // box corners.
                Vector3 Nrml = Vector3.unitZ;
                Plane pl = new Plane(Nrml, this.transformation.Matrix.Origin);

                return pl;

            }
        }

        /// <summary>
        /// The new width and height come from the new box's Width and Depth. The centre shift is
        /// applied through Move without a separate undo entry. Example: an old box centred at (0,0)
        /// resized to (-1,-3)…(5,7) gives Width 6, Height 10 and a move of (2,2). Boxes with width
        /// or depth of 1e-6 or less are ignored, so the bar never collapses to zero size.
        /// </summary>
        public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
        {
            base.Resize(resizeData, createUndoEntry);
            try
            {
                ColorBarProperties F = ColorBarProps;
                if (F != null)
                {
                    Poly3 P1 = resizeData.oldGeo as Poly3;
                    if (P1 == null)
                        return;
                    Poly3 P2 = resizeData.newGeo as Poly3;
                    if (P2 == null)
                        return;

                    BBox3 oldBox = P1.GetBBox();
                    BBox3 newBox = P2.GetBBox();
                    if (newBox.Depth > 1e-6 && newBox.Width > 1e-6)
                    {
                        Vector3 oldCNT = 0.5 * (oldBox.min + oldBox.max);
                        Vector3 newCNT = 0.5 * (newBox.min + newBox.max);

                        double dxMoveX = newCNT.x - oldCNT.x;
                        double dyMoveY = newCNT.y - oldCNT.y;

                        F.Width = newBox.Width;
                        F.Height = newBox.Depth;
                        this.Move(new Vector3(dxMoveX, dyMoveY, 0), false);
                    }
                }
            }
            catch (Exception T)
            {
                Logging.Log(null, T.StackTrace, LoggingType.Error);
            }
        }

        public override DragPointList GetDragPoints(DragPoint.eType type)
        {
            Poly3 P = GetBoxPoly3();
            // Free-point and 2D-vertex requests both yield one free drag point per corner. Line
            // requests yield one point per edge, closing the ring: with four corners, edge 3 links
            // corner 3 to corner 0 through the modulo. Other types go to the base class.
            if (type == DragPoint.eType.TYPE_FREE_POINT || type == DragPoint.eType.TYPE_VERTEX_2D_POLY)
            {
                DragPointList V = new DragPointList();
                foreach (Vector3 A in P.Points)
                {
                    V.Add(new DragPoint
                    {
                        Type = DragPoint.eType.TYPE_FREE_POINT,
                        LinkPoint1 = A,
                        LinkPoint2 = null,
                        IsModified = false
                    });
                }

                return V;
            }
            else if (type == DragPoint.eType.TYPE_LINE_2D_POLY)
            {
                DragPointList B = new DragPointList();
                int dxCntPoints = P.Points.Count;
                for (int I = 0; I < dxCntPoints; ++I)
                {
                    int T = (I + 1) % dxCntPoints;
                    B.Add(new DragPoint
                    {
                        Type = type,
                        LinkPoint1 = P.Points[I],
                        LinkPoint2 = P.Points[T]
                    });

                }

                return B;
            }

            return base.GetDragPoints(type);
        }


        #endregion
    }
}
