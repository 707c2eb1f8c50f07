using System;
using Brivelin.PrilaZo;
using Brivelin.CyMath;

namespace Brivelin.CyVisu.Public {
	/// <summary>
	/// Ein Measurement-Objekt	
	/// </summary>
	public class Measurement3D : ICloneable {
		/// <summary>
		/// Position 1 lokal zu Node1
		/// </summary>
		public Vector3 Position1 = new Vector3();
		
		/// <summary>
		/// Position 2 lokal zu Node2
		/// </summary>
		public Vector3 Position2 = new Vector3();	

		/// <summary>
		/// Referenzknoten 1
		/// </summary>
		public ISceneNode Node1;
		
		/// <summary>
		/// Referenzknoten 2
		/// </summary>
		public ISceneNode Node2;		
		
		/// <summary>
		/// Text der Messung
		/// </summary>
		public string Label = "";
		
		/// <summary>
		/// Skalierfaktor zur Maßumrechnung
		/// </summary>
		public double Factor = 1;
		
		/// <summary>
		/// Kennzeichen ob Measurement selektiert ist
		/// </summary>
		public bool Selected;

		public Measurement3D() {
		}
		
		/// <summary>
		/// Klont(dupliziert) die Instanz
		/// </summary>
		/// <returns>Geklonte Instanz</returns>
		public object Clone() {
			Measurement3D m = new Measurement3D();
			m.CopyValuesFrom( this);
			return m;
		}

		/// <summary>
		/// Nodes are shared references, while positions are copied value by value into this
		/// instance's own vectors, so the two measurements never share a Vector3.
		/// </summary>
		public void CopyValuesFrom( Measurement3D other) {
			if( other == null) {
				throw new BaseArgumentNullException();
			}
			
			this.Node1 = other.Node1;
			this.Node2 = other.Node2;
			this.Label = other.Label;
			this.Factor = other.Factor;
			this.Selected = other.Selected;
			this.Position1.CopyValuesFrom( other.Position1);
			this.Position2.CopyValuesFrom( other.Position2);
		}
			
		/// <summary>
		/// Mirror of CopyValuesFrom that writes this instance's values into the given target.
		/// </summary>
		public void CopyValuesTo( Measurement3D other) {
			if( other == null) {
				throw new BaseArgumentNullException();
			}
		    other.CopyValuesFrom( this);
		}
	}
}
