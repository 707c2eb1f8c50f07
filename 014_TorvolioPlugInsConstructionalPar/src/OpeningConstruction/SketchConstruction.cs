/*
 * Draws an opening construction as a 2D sketch of frame, casement, filling, bar, type-symbol and
 * parameter primitives. Assigning ConstructionProps triggers RenderConstruction, which computes
 * the construction geometry if needed, fits the world area to the frame and parameter bounds, and
 * adds the primitives in drawing order. When the sketch's parent is a ConstructionControl,
 * primitives are linked to its combo boxes. Clicking a primitive linked to the casement combo
 * stores its index and attaches a context menu whose handler passes that index back to the parent.
 * The color properties are read only while rendering, so changing them has no visible effect until
 * the next render.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;


namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	/// <summary>
	/// A informational sketch. This sketch shows which material should be placed at which position
	/// </summary>
	public class SketchConstruction : SketchDynamic  {
		
		/// <summary>
		/// Init a new sketch with a specified name.
		/// </summary>
		public SketchConstruction()   {
			InitializeComponent();
			
			// Create the special contextmenu for changing filling bars
			contextMenu = new System.Windows.Forms.ContextMenu();
			// The menu is built once here and is only attached to the control by OnItemClicked.
			contextMenu.MenuItems.Add(ResourceHelper.GetString("strEditBars"), new EventHandler(OnEditBarsContextMenu));

		}
		#region Events
		/// <summary>
		/// The bar-editing menu appears only for items linked to the combo named "cboCasement", and
		/// the item's selected index is kept for the menu handler. Any other click detaches the
		/// menu and resets the index to -1, so a stale casement cannot be edited.
		/// </summary>
		protected override void OnItemClicked(SketchItem item)   {
			base.OnItemClicked (item);
			if(item.Control != null && item.Control.Name == "cboCasement")   {
				ContextMenu = contextMenu;
				casementIndex = item.ControlSelectedIndex;
			} else   {
				ContextMenu = null;
				casementIndex = -1;
			}
		}
		#endregion   
		private	Color	colorBar = Color.Brown;
		private	Color	colorFrame = Color.DimGray;
		private	Color	colorCasement = Color.LightSteelBlue;
		private	Color	colorFilling = Color.PowderBlue;
		private	Color	colorOutline = Color.Black;

		private	OpeningConstructionProperties		constructionProps;
		private ContextMenu		contextMenu;
		/// <summary>
		/// -1 means no casement is selected, and OnEditBarsContextMenu then does nothing.
		/// </summary>
		private	int	casementIndex = -1;
		[DefaultValue(null)]
		[Browsable(false)]
		public OpeningConstructionProperties ConstructionProps   {
			get   {	return constructionProps;	}
			// There is no change check, so assigning the same object again still rebuilds every
			// primitive.
			set   {
				constructionProps = value;
				// Assigning properties without a construction clears the previous sketch content.
				if(constructionProps != null && constructionProps.Construction != null)
					 RenderConstruction();
				else
					Clear(true);
			}
		}
		/// <summary>
		/// color of the filling bars
		/// </summary>
		[Browsable(true)]
		[System.ComponentModel.DefaultValue(typeof(Color), "Brown")]
		[System.ComponentModel.Category("Sketch")]
		public Color ColorBar   {
			get   {	return colorBar;	}
			set   {	colorBar = value;	}
		}

		[Browsable(true)]
		[Category("Sketch")]
		[DefaultValue(typeof(Color), "DimGray")]
		public Color ColorFrame   {
			get   {	return colorFrame;	}
			set   {	colorFrame = value;	}
		}

		[DefaultValue(typeof(Color), "LightSteelBlue")]
		[Browsable(true)]
		[Category("Sketch")]
		public Color ColorCasement   {
			get   {	return colorCasement;	}
			set   {	colorCasement = value;	}
		}
		
		[Browsable(true)]
		[Category("Sketch")]
		[DefaultValue(typeof(Color), "PowderBlue")]
		public Color ColorFilling   {
			get   {	return colorFilling;	}
			set   {	colorFilling = value;	}
		}

		[Category("Sketch")]
		[Browsable(true)]
		[DefaultValue(typeof(Color), "Black")]
		public Color ColorOutline   {
			get   {	return colorOutline;	}
			set   {	colorOutline = value;	}
		}

		/// <summary>
		/// Runs from the context menu. It does nothing unless a casement was clicked and the
		/// sketch's direct parent is a ConstructionControl.
		/// </summary>
		private void OnEditBarsContextMenu(object sender, EventArgs e)   {
			if(casementIndex < 0)
				return; // nothing to do...

			ConstructionControl control = Parent as ConstructionControl;
			if(control == null)
				return;

			control.EditBars(casementIndex);
		}
		private void InitializeComponent()   {
			SuspendLayout();
			// 
			// SketchConstruction
			// 
			AutoScroll = true;
			AutoScrollMinSize = new Size(200, 240);
			Size = new Size(200, 240);
			VirtualSize = new Size(200, 240);
			ResumeLayout(false);
		}

		/// <summary>
		/// Every call starts from an empty sketch. If any step throws, the exception is logged
		/// rather than rethrown, and the sketch keeps the primitives added before the failure.
		/// </summary>
		private void RenderConstruction()   {
			Clear(true);
			if(constructionProps == null || constructionProps.Construction == null)
				return;

			// Width and height are copied from the properties only when the geometry is not yet
			// computed. A computed construction keeps its geometry even if the property dimensions
			// differ.
			if(!constructionProps.Construction.IsComputed)   {
				constructionProps.Construction.Width = constructionProps.Width;
				constructionProps.Construction.Height = constructionProps.Height;
				constructionProps.Construction.ComputeGeometry();
			}
			// This is null when the sketch is not hosted in a ConstructionControl; primitives are
			// then added without combo links.
			var controlList = Parent as ConstructionControl;
			try   {
				BBox2 physicalBounds = GetInitializedBBox2FromConstr();
				// This adds a 10% margin. For example, 1000 x 1200 bounds give a 1100 x 1320 world
				// area, which is centered on the bounds' center.
				WorldWidth = physicalBounds.Width * 1.1;
				WorldHeight = physicalBounds.Height* 1.1;
				// center it to the origin
				WorldOrigin = new Vector2(physicalBounds.min.x + 0.5 * physicalBounds.Width,
					physicalBounds.min.y + 0.5 *  physicalBounds.Height);

				// frame
				Poly3List frameOutlines = constructionProps.Construction.Frame.CreateSolidOutlines(PlaneType.XY);
				// The frame-element loop sits inside this check, so when no frame outlines are
				// returned, no frame elements are drawn either.
				if(frameOutlines != null)   {
					foreach(Poly3 poly in frameOutlines)   {
						SketchPolygon sketchPoly =  new SketchPolygon(this, poly);
						sketchPoly.Filling.FillStyle = FillStyle.Color;
						sketchPoly.Filling.FillColor = this.colorFrame;
						sketchPoly.LineProps.LineColor = this.colorOutline;
						AddPrimitive(sketchPoly);
					
					}
					// Frame elements are added once, after all frame outline polygons.
					foreach(var element in constructionProps.Construction.Frame.Elements)   {
						var outlineElement = new SketchPolygon(this, element.CreateOutlinePoly2(0d));
						outlineElement.Filling.FillStyle = FillStyle.Color;
						outlineElement.Filling.FillColor = this.colorFrame;
						outlineElement.LineProps.LineColor = this.colorOutline;
						if(controlList != null)   {
							// The returned index is stored with the primitive so that a click on
							// the element selects the matching cboElement entry.
							var elementProp = controlList.GetElementIndex(element);								
							AddPrimitive(outlineElement, controlList.cboElement, elementProp);
						} else  {
							AddPrimitive( outlineElement);
						}
					}
				}

				// The loop index i is passed for casement fillings so it matches the cboCasement
				// entry. Null casements are skipped but still use up an index.
				for(int i=0; i<constructionProps.Construction.Casements.Count; i++)    {
					Casement cas = constructionProps.Construction.Casements[i];
					if(cas == null)
						continue;
					//  Draw a frame element only if the element has frame
					bool createFrame = cas.CreateFrame;
					// A casement without its own frame still gets its elements, filling and type
					// symbol drawn.
					if(createFrame)   {
						Poly3List list = cas.CreateSolidOutlines(PlaneType.XY);
						if(list != null)   {
							foreach(var poly3 in list)   {
								var outlineElement = new SketchPolygon(this, poly3);
								outlineElement.Filling.FillStyle = FillStyle.Color;
								outlineElement.Filling.FillColor = this.colorCasement;
								outlineElement.LineProps.LineColor = this.colorOutline;
								AddPrimitive(outlineElement);
							}
						}
					}
					// draw all other elements of the casement
					foreach(var element in cas.Elements)   {
						var outlineElement = new SketchPolygon(this, element.CreateOutlinePoly2(0d));
						outlineElement.Filling.FillStyle = FillStyle.Color;
						outlineElement.Filling.FillColor = this.colorCasement;
						outlineElement.LineProps.LineColor = this.colorOutline;
						if(controlList != null)   {
							var elementProp = controlList.GetElementIndex(element);
							AddPrimitive(outlineElement, controlList.cboElement, elementProp);
						} else  {
							AddPrimitive(outlineElement);
						}
					}

					// draw filling (shape and bars) if the casement has filling
					if(cas.Filling != null)   {
						
						// Filling
						SketchPolygon casPoly = new SketchPolygon( this, cas.Filling.Shape.Contour);
						// The filling is shown as a hatched gradient between the sketch background
						// and colorFilling, running diagonally.
						casPoly.Filling.FillStyle = FillStyle.HatchedGradient;
						casPoly.Filling.LinearGradientMode = LinearGradientMode.ForwardDiagonal;
						casPoly.Filling.FillColor = this.BackColor;
						casPoly.Filling.BackColor = this.colorFilling;
						casPoly.LineProps.LineColor = this.colorOutline;
						// Only the filling polygon is linked to cboCasement, so clicking the
						// filling is what enables the bar-editing menu.
						if(controlList != null)
							AddPrimitive(casPoly, controlList.cboCasement, i);
						else 
							AddPrimitive(casPoly);


						// Bar arrangement
						if(cas.Filling.BarArrangement != null && cas.Filling.BarArrangement.IsComputed)   {
							// Bars are drawn only once their arrangement is computed. Bar areas
							// have no outline, so their edges are drawn afterwards as separate
							// lines with default line properties.
							foreach(Poly2 contour in cas.Filling.BarArrangement.BarContours)   {
								SketchPolygon barPoly = new SketchPolygon( this, contour);
								barPoly.Filling.FillStyle = FillStyle.Color;
								barPoly.Filling.FillColor = this.colorBar;
								barPoly.LineProps.LineStyle = LineStyle.Empty;
								AddPrimitive(barPoly);
							}

							// draw all bar edges
							foreach(Line2 line in cas.Filling.BarArrangement.BarEdges)    {
								SketchLine barLine = new SketchLine(this, line);
								AddPrimitive(barLine);
							}							
						}
					}//if
					
					// type identifier of the casement
					{	Line2List list = cas.CreateTypeSymbol();
						// Type-symbol lines use the default line properties, not the outline
						// color.
						if(list != null && list.Count > 0)   {
							foreach(Line2 line in list)    {
								SketchLine sketchLine = new SketchLine(this, line);
								AddPrimitive(sketchLine);
							}
						}
					}
				}//for														   

				// Show explanation lines for the parameter
				for(int i=0; i<constructionProps.Construction.Parameters.Count; i++)    {
					// Index i ties each measure line to its cboParameter entry; null parameters
					// are skipped.
					Parameter param = constructionProps.Construction.Parameters[i];
					if(param != null)   {
						// The measure primitive is laid along the parameter's base line and
						// labelled with its Distance.
						SketchMeasureLength paramPrim = new SketchMeasureLength(this, param.CreateBaseLine(), param.Distance);
						if(controlList != null)
							AddPrimitive(paramPrim, controlList.cboParameter, i);
						else 
							AddPrimitive(paramPrim);
					}
				}
			} catch(Exception ex)   {
				Logging.Log(this, "Redraw", ex, LoggingType.Error);
			}
		}
		/// <summary>
		/// Returns the union of the frame contour's box and every parameter's box, or an empty
		/// BBox2 without a construction. The same compute-if-needed step as in RenderConstruction
		/// lets it be called on its own.
		/// </summary>
		private BBox2 GetInitializedBBox2FromConstr()    {
			if(constructionProps == null || constructionProps.Construction == null)
				return new BBox2();

			if(!constructionProps.Construction.IsComputed)   {
				constructionProps.Construction.Width = constructionProps.Width;
				constructionProps.Construction.Height = constructionProps.Height;
				constructionProps.Construction.ComputeGeometry();
			}
			// add bounding box of the frame  etc
			BBox2 bounds = constructionProps.Construction.Frame.Shape.Contour.GetBBox();
			// add bounding box of the parameter lines
			foreach(Parameter param in constructionProps.Construction.Parameters)
				bounds.AddBounds(param.GetBBox());

			return bounds;
		}

		
	}
}
