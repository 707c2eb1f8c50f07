/*
 * Draws a plan view of a roof's surfaces, coloring each one by whether it belongs to a left
 * section, a right section or neither, and can overlay an arrow polygon between the sections.
 * RefreshRoofSurfaces builds the surface polygons, clears the sketch, fits the world window to
 * their XY bounds and adds one filled polygon per surface. When WithArrows is set, it then adds
 * the polygon from CreateRoofSectionPoly. The color properties are read during a refresh, so they
 * must be set before it is called. Any exception during a refresh goes to Globals.ShowError
 * instead of propagating.
 */
using System;
using System.Windows.Forms;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Tools
{
	public class SketchRoofSurfaces : SketchDynamic
	{
		#region Campos Privados

		bool showArrows = false;
		bool sectionExchanged = false;
		System.Drawing.Color roofSurfaceColor = System.Drawing.Color.DarkRed;
		System.Drawing.Color sectionSurfaceColor = System.Drawing.Color.Red;
		System.Drawing.Color oppoSectionSurfaceColor = System.Drawing.Color.Firebrick;
		System.Drawing.Color roofLineColor = System.Drawing.Color.Black;

		#endregion

		#region Constructores

		public SketchRoofSurfaces()
		{
			InitializeComponent();
		}
		#endregion


		#region Metodos Publicos
		public void RefreshRoofSurfaces( BaseRoofShape roof, Section secLeft, Section secRight, bool sectionExchanged )
		{
			try
			{
				if( secLeft == null || secLeft == null )
					return;
				Poly3List roofPolys = BatiUtils.CreateSufacePolys( roof );
				if( roofPolys != null )
				{
					this.BaseSketch = null;

					this.Clear( false );

					// Bounds start at opposite extremes so the first point replaces both. Only x
					// and y are tracked, so the view is a plan projection.
					Vector2 originAntVec = new Vector2( 1E99, 1E99 ); //Farther from Bounding box
					Vector2 endAntVec = new Vector2( -1E99, -1E99 );
					foreach( CyRoofSurface rs in roofPolys )
					{

						foreach( Vector3 pointVec in rs.Points )
						{
							originAntVec.x = Util.Min( originAntVec.x, pointVec.x );
							originAntVec.y = Util.Min( originAntVec.y, pointVec.y );
							endAntVec.x = Util.Max( endAntVec.x, pointVec.x );
							endAntVec.y = Util.Max( endAntVec.y, pointVec.y );
						}
					}

					// The window is centered on the bounding box and enlarged by 10%. For example,
					// x running from 0 to 10 gives an origin x of 5 and a width of 11.
					double centerX = (originAntVec.x + endAntVec.x)*0.5;
					double centerY = (originAntVec.y + endAntVec.y)*0.5;
					this.WorldOrigin = new Vector2( centerX, centerY );
					this.WorldWidth = (endAntVec.x - originAntVec.x)* 1.1;
					this.WorldHeight = (endAntVec.y - originAntVec.y) * 1.1;

					foreach( CyRoofSurface rs in roofPolys )
					{
						
						// Each surface's crease must reference a RoofCrease whose parent is a
						// Section. Otherwise the cast or the next dereference throws, and the
						// refresh ends in the catch block.
						Section parentSection = ( rs.Crease.CreaseDataReference as RoofCrease ).ParentSection as Section;
						// When exchanged, a surface is matched through its section's opposite,
						// which swaps which surfaces get the left and right colors.
						if( sectionExchanged && parentSection.OppoSection != null )
							parentSection = parentSection.OppoSection;
						// Matching compares BaseObjectReference values, not the Section instances
						// themselves.
						if( parentSection.BaseObjectReference == secLeft.BaseObjectReference )
						{
							SketchPolygon sp = new SketchPolygon( this, rs );
							this.AddPrimitive( sp );
							sp.Filling.FillColor = SectionSurfaceColor;
							sp.Filling.BackColor = SectionSurfaceColor;
							sp.LineProps.LineColor = roofLineColor;

						}
						else
						{
							// With no right section, the flag sends every surface not matched to
							// the left section to the plain roof color.
							bool roofDrawed = false;
							if( secRight != null )
							{
								if( parentSection.BaseObjectReference == secRight.BaseObjectReference )
								{
									SketchPolygon sp = new SketchPolygon( this, rs );
									this.AddPrimitive( sp );
									sp.Filling.FillColor = OppoSectionSurfaceColor;
									sp.Filling.BackColor = OppoSectionSurfaceColor;
									sp.LineProps.LineColor = roofLineColor;
								}
								else
								{
									SketchPolygon sp = new SketchPolygon( this, rs );
									this.AddPrimitive( sp );
									sp.Filling.FillColor = RoofSurfaceColor;
									sp.Filling.BackColor = RoofSurfaceColor;
									sp.LineProps.LineColor = roofLineColor;
								}
							}
							else
								roofDrawed = true;
							if( roofDrawed )
							{
								SketchPolygon sp = new SketchPolygon( this, rs );
								this.AddPrimitive( sp );
								sp.Filling.FillColor = RoofSurfaceColor;
								sp.Filling.BackColor = RoofSurfaceColor;
								sp.LineProps.LineColor = roofLineColor;
							}
						}
					}

					// The arrow is built from the sections as passed in, without the exchange
					// applied above.
					if( this.showArrows )
					{
						Poly3 sectionPoly = CreateRoofSectionPoly( secLeft, secRight );
						if( sectionPoly != null )
						{
							SketchPolygon sectionSp = new SketchPolygon( this, sectionPoly );
							this.AddPrimitive( sectionSp );
							sectionSp.Filling.FillColor = System.Drawing.Color.Black;
							sectionSp.Filling.BackColor = System.Drawing.Color.Black;
						}
					}
				}
			}
			catch( System.Exception e )
			{
				Globals.ShowError( e );
			}


			return;

		}

		#endregion
		#region Metodos Privados

		/// <summary>
		/// Returns null for a null section or for any exception. With two sections it builds a
		/// double-headed arrow between their reference edges; with one it builds a thin strip.
		/// </summary>
		public static Poly3 CreateRoofSectionPoly(Section section, Section opposideSection)
		{
			Poly3 poly;
			try
			{
				if( section == null )
				{
					poly = null;
				}
				else
				{
					Line3 l1 = section.ReferenceEdge;
					if( opposideSection != null )
					{
						//Caso con 2 secciones
						Line3 l2 = opposideSection.ReferenceEdge;
						// The arrow runs from the midpoint of this section's reference edge to the
						// perpendicular foot on the other edge. It is drawn in a local frame along
						// x from 0 to h and placed by the matrix built from those two points.
						Vector3 l1Mid = (l1.p1 + l1.p2) * 0.5;
						Vector3 l2Mid = l2.PerpendicularPoint( l1Mid );
						Matrix34 mat = Matrix34.FromTwoPoints( l1Mid, l2Mid );
						double h = l1Mid.GetDistanceTo( l2Mid );
						// The head size scales with the length. For example, h = 5 gives w = 0.5,
						// H1 = 0.25 and quote 0.1.
						double w = h / 10.0;
						double H1 = w / 2.0;
						double factor = 1.0;
						double quote = factor * 0.10;
						if( quote <= 0 )
							quote = 0.010;

						Poly3 arrow = new Poly3();
						// All six points lie on one side of the local x axis. They form heads at
						// both ends joined along the axis, and the polygon closes back to the
						// first point.
						arrow.Points.Add( new Vector3( w * factor, quote, 0 ) );
						arrow.Points.Add( new Vector3( H1 * factor, w * factor, 0 ) );
						arrow.Points.Add( new Vector3( 0, 0, 0 ) );
						arrow.Points.Add( new Vector3( h, 0, 0 ) );
						arrow.Points.Add( new Vector3( h - H1 * factor, w * factor, 0 ) );
						arrow.Points.Add( new Vector3( h - w * factor, quote, 0 ) );
						arrow.Closed = true;
						arrow.Transform( new Matrix4( mat ) );
						poly = arrow;
					}
					else
					{
						//caso con una sola seccion.
						Vector3 l1Mid = (l1.p1 + l1.p2) * 0.5;
						// A parallel offset by a fixed 1.5 supplies the second midpoint. Bands
						// 0.02 to either side of the joining segment give a closed strip 0.04
						// wide.
						Line3 l1p = l1.CreateParallel( 1.50 );
						Vector3 l2Mid = (l1p.p1 + l1p.p2) * 0.5;
						Line3 l1mid_l21mid = new Line3( l1Mid, l2Mid );
						Line3 l1mid_l21mid_up = l1mid_l21mid.CreateParallel( 0.02 );
						Line3 l1mid_l21mid_dn = l1mid_l21mid.CreateParallel( -0.02 );

						Poly3 arrow = new Poly3();
						arrow.Points.Add( l1mid_l21mid_up.p1 );
						arrow.Points.Add( l1mid_l21mid_up.p2 );
						arrow.Points.Add( l1mid_l21mid_dn.p2 );
						arrow.Points.Add( l1mid_l21mid_dn.p1 );
						arrow.Closed = true;
						poly = arrow;
					}
				}
			}
			catch( System.Exception e )
			{
				// Only the stack trace is logged; the caller sees null.
				Logging.Log( null, e.StackTrace, Torvolio.PrilaZo.LoggingType.Error );
				poly = null;
			}

			return poly;
		}

		#endregion
		#region Propiedades
		#region INTERFACE
		public bool WithArrows
		{
			get { return showArrows; }
			set { showArrows = value; }
		}
		public System.Drawing.Color RoofSurfaceColor
		{
			get { return roofSurfaceColor; }
			set { roofSurfaceColor = value; }
		}
		public System.Drawing.Color SectionSurfaceColor
		{
			get { return sectionSurfaceColor; }
			set { sectionSurfaceColor = value; }
		}
		public System.Drawing.Color OppoSectionSurfaceColor
		{
			get { return oppoSectionSurfaceColor; }
			set { oppoSectionSurfaceColor = value; }
		}
		public System.Drawing.Color RoofLineColor
		{
			get { return roofLineColor; }
			set { roofLineColor = value; }
		}

		/// <summary>
		/// Stores a flag only; RefreshRoofSurfaces uses its own parameter of this name.
		/// </summary>
		public bool SectionExchanged
		{
			get { return sectionExchanged; }
			set { sectionExchanged = value; }
		}

		#endregion
		#endregion


		#region Windows Script Generated Code
		/// <summary>
		/// Sets a 200 by 200 control and a default 100 by 100 world window, which
		/// RefreshRoofSurfaces replaces.
		/// </summary>
		private void InitializeComponent()
		{

			this.SuspendLayout();
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size( 200, 200 );
			base.Size = new System.Drawing.Size( 200, 200 );
			base.VirtualSize = new System.Drawing.Size( 200, 200 );
			base.WorldHeight = 100;
			base.WorldWidth = 100;
			this.ResumeLayout( false );
		}
		#endregion
	}
}
