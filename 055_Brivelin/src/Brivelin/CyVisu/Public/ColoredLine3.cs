using System;
using System.Runtime.Serialization;
using Brivelin.PrilaZo;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath;


namespace Brivelin.CyVisu.Public {

	/// <summary>
	/// Farbige Linie
	/// </summary>
	[Serializable()]
	public class ColoredLine3:ICloneable {
#region Membervariable
		private Line3 line = null;
		private bool endless = false;
		private Color4 color = null;
		private Color4 selColor = null;
		private bool selected = false;
		
		private ISceneNode parentNode = null;
		private Plane referencePlane = null;
		// stayOnTop erforderlich für Anzeige der Labels auf und hinter der Fläche sichtbar bzw. nicht sichtbar
		private bool stayOnTop = false;
		private float width = 1f;
		
#endregion

#region Konstruktoren

		/// <summary>
		/// Default Konstruktor
		/// </summary>
		public ColoredLine3() {
			this.line = new Line3();
			this.endless = false;
			// Default colors are green when unselected and red when selected.
			color = new Color4( 0, 1, 0);
			selColor = new Color4( System.Drawing.Color.Red );
			selected = false;
			referencePlane = null;
			stayOnTop = false;
		}

		/// <summary>
		/// Copykonstruktor
		/// </summary>
		/// <param name="l2"></param>
		public ColoredLine3( ColoredLine3 l2) {
			if( l2 == null) {
				throw new BaseArgumentNullException( "l2", "ColoredLine3.contructor( ColoredLine3)");
			}
			
			// Line, colors and plane are copied deeply, so editing the copy never changes the
			// source's geometry or colors.
			this.line = new Line3( l2.Line);
			this.endless = l2.Endless;
			this.color = new Color4( l2.Color);
			this.selColor = new Color4( l2.SelectedColor);
			this.selected = l2.Selected;
			this.referencePlane = ( l2.ReferencePlane != null) ? new Plane( l2.ReferencePlane) : null;
			// ParentNode is not taken from the source, so a copy or clone always starts with no
			// parent node.
			stayOnTop = l2.StayOnTop;
			width = l2.width;
		}

		/// <summary>
		/// Konstruktor
		/// </summary>
		/// <param name="srcLine">Linie3</param>
		/// <param name="endless">Kennzeichen ob Linie unbegrenzt dargestellt werden soll</param>
		/// <param name="srcColor">Farbe der Linie wenn nicht selektiert</param>
		/// <param name="selColor">Farbe der Linie wenn selektiert</param>
		/// <param name="selected">Kennzeichen ob Linie selektiert ist</param>
		/// <param name="referencePlane">Normalebene der Linie für Richtungsanzeige</param>
		public ColoredLine3( Line3 srcLine, bool endless, Color4 srcColor, Color4 selColor, bool selected, Plane referencePlane, bool stayOnTop) {
			if( srcLine == null) {
				throw new BaseArgumentNullException( "srcLine", "ColoredLines3()");
			}
			if( srcColor == null) {
				throw new BaseArgumentNullException( "srcColor", "ColoredLines3()");
			}
			if( selColor == null) {
				throw new BaseArgumentNullException( "selColor", "ColoredLines3()");
			}
			
			// Inputs are copied, so later changes to the caller's objects do not reach this line;
			// the setters below store references without copying.
			this.line = new Line3( srcLine);
			this.endless = endless;
			this.color = new Color4( srcColor);
			this.selColor = new Color4( selColor);
			this.selected = selected;
			this.referencePlane = ( referencePlane != null) ? new Plane( referencePlane) : null;
			// Width is not a parameter here and keeps its default of 1.
			this.stayOnTop = stayOnTop;
		}
		
		/// <summary>
		/// Deserialisierung
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected ColoredLine3(SerializationInfo info, StreamingContext context) {
			line = (Line3) info.GetValue( "line", typeof(Line3));
			endless = (bool) info.GetValue( "endless", typeof(bool));
			color = (Color4) info.GetValue( "color", typeof(Color4));
			selColor = (Color4) info.GetValue( "selColor", typeof(Color4));
			selected = (bool) info.GetValue( "selected", typeof(bool));
			// A plane is read only when the flag is true, so a stream carrying the flag must also
			// carry the plane entry.
			bool hasReferencePlane = (bool) info.GetValue( "hasReferencePlane", typeof(bool));
			referencePlane = hasReferencePlane ? (Plane) info.GetValue( "referencePlane", typeof(Plane)) : null;
			stayOnTop = (bool) info.GetValue( "stayOnTop", typeof(bool));
			// Streams written without a width entry still load, and the width then stays at its
			// field default of 1.
			try { width = (float)info.GetValue( "width", typeof(float));}
			catch {}
		}		

#endregion

#region public Properties

		/// <summary>
		/// Linie
		/// </summary>
		public Line3 Line {
			get { return line; }
			set { line = value; }
		}

		/// <summary>
		/// true = Linie ist ein Strahl ohne Anfang oder Ende
		/// </summary>
		public bool Endless {
			get { return endless; }
			set { endless = value; }
		}
		
		/// <summary>
		/// Farbe der Linie wenn sie nicht selektiert ist
		/// </summary>
		public Color4 Color {
			get { return color; }
			set { color = value; }
		}
		
		public bool Selected {
			get { return selected; }
			set { selected = value; }
		}
				
		/// <summary>
		/// Farbe der Selektion
		/// </summary>
		public Color4 SelectedColor {
			get { return selColor; }
			set { selColor = value; }
		}
		
		/// <summary>
		/// Elternknoten der Linie
		/// </summary>
		public ISceneNode ParentNode {
			get { return this.parentNode; }
			set { this.parentNode = value; }
		}
		
		/// <summary>
		/// Kennzeichen für eine Referenzebene für Richtungsanzeige (null = keine)
		/// </summary>
		public Plane ReferencePlane {
			get { return this.referencePlane; }
			set { this.referencePlane = value; }
		}
		
		/// <summary>
		/// Kennzeichen ob Linie immer im Vordergrund zeichnen soll(wird bei zeichnen mit flatShading verwendet)
		/// </summary>
		public bool StayOnTop {
			get { return this.stayOnTop; }
			set { this.stayOnTop = value; }
		}
		
		/// <summary>
		/// Breite der Linie/Pfeil
		/// </summary>
		public float Width {
			get { return this.width; }
			set { this.width = value; }
		}
#endregion
		
#region ICloneable Member
		/// <summary>
		/// Klont(dupliziert) die Instanz
		/// </summary>
		/// <returns>Geklonte Instanz</returns>
		public object Clone() {
			// Inherits the copy constructor's rules, so the clone has no parent node and stayOnTop
			// false.
			return new ColoredLine3( this);
		}
#endregion
		
#region Serialisierung

		/// <summary>
		/// Schreibt die Serialisierungsdaten
		/// </summary>
		/// <param name="info">Serialisierungsdaten</param>
		/// <param name="context">Streamingkontext (unbenutzt)</param>
		public virtual void GetObjectData( SerializationInfo info, StreamingContext context) {
			info.AddValue( "line", line);
			info.AddValue( "endless", endless);
			info.AddValue( "color", color);
			info.AddValue( "selColor", selColor);
			info.AddValue( "selected", selected);
			// The hasReferencePlane entry tells the deserialization constructor whether a plane entry follows.
			info.AddValue( "hasReferencePlane", referencePlane != null);
			if( referencePlane != null) {
				info.AddValue( "referencePlane", referencePlane);
			}
			info.AddValue( "stayOnTop", this.stayOnTop);
			info.AddValue( "width", width);
		}

#endregion

	}
} //namespace
