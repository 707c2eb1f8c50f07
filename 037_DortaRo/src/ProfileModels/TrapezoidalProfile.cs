using System;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyMath;

namespace ProfileModels
{
	/// <summary>
	/// Beschreibt ein einfaches Profil, das aus drei Höhenlinien (stirnknick-unten, oben, stirnknick unten) besteht.
	/// 
	/// </summary>
	internal class TrapezoidalProfile
	{
		/// <summary>
		/// Dieser Text wird in den Tabellenreihen in der ersten Spalte dargestellt.
		/// </summary>
		string _lettering = "";

		/// <summary>
		/// Beschreibt den Schenkel links.
		/// </summary>
		Poly2 _left = new Poly2();

		/// <summary>
		/// Beschreibt den Mittelteil mit zwischen Stirn- und Oberteil (mit Segmentrepetition).
		/// </summary>
		Poly2 _midd = new Poly2();

		/// <summary>
		/// Beschreibt den Schenkel rechts.
		/// </summary>
		Poly2 _righ = new Poly2();

		/// <summary>
		/// This is how many times Poly_midd is repeated. With 0 the right arm follows the left arm
		/// directly.
		/// </summary>
		int _cntMiddSegs = 0;

		/// <summary>
		/// Beschriftung.
		/// </summary>
		public string Lettering { get { return _lettering; } set { _lettering = value; } }
		/// <summary>
		/// Schenkelteil links.
		/// </summary>
		public Poly2 Poly_left { get { return _left; } set { _left = value; } }
		/// <summary>
		/// Mittelteil.
		/// </summary>
		public Poly2 Poly_midd { get { return _midd; } set { _midd = value; } }
		/// <summary>
		/// Schenkelteil rechts.
		/// </summary>
		public Poly2 Poly_righ { get { return _righ; } set { _righ = value; } }
		/// <summary>
		/// Anzahl der Segmente, die der Mittelteil hat.
		/// </summary>
		public int CntMiddSegs { get { return _cntMiddSegs; } set { _cntMiddSegs = value; } }

		/// <summary>
		/// C''tor.
		/// </summary>
		public TrapezoidalProfile()
		{
		}

		/// <summary>
		/// Gibt eine Instance mit einem Beispielprofil zurück.
		/// </summary>
		/// <returns></returns>
		public static TrapezoidalProfile CreateExample001()
		{
			// -----------------------------------------------------------------------
			// Punkte des linken Arms (Stirnseite):
			// -----------------------------------------------------------------------
			TrapezoidalProfile tp = new TrapezoidalProfile();
			tp.Poly_left.Points.Add( new Vector2( 0, 0 ) );

			tp.Poly_left.Points.Add( new Vector2( -0.03, 0.03 ) );

			tp.Poly_left.Points.Add( new Vector2( -0.03, 0.12 ) );

			tp.Poly_left.Points.Add( new Vector2( 0, 0.12 ) );

			tp.Poly_left.Points.Add( new Vector2( 0, 0.08 ) );

			// -----------------------------------------------------------------------
			// Punkte des Mittelteils (sich wiederholende Elemente):
			// -----------------------------------------------------------------------
			// Die zugehörigen Punkte liegen im Koordinatenursprung auf!

			tp.CntMiddSegs = 10;
			// The middle segment starts at the origin and ends at x = 0.19 on the baseline. This
			// end x is the repeat pitch in GetCrossSectionPoly.
			tp.Poly_midd.Points.Add( new Vector2( 0, 0 ) );

			tp.Poly_midd.Points.Add( new Vector2( 0.03, 0 ) );

			tp.Poly_midd.Points.Add( new Vector2( 0.06, 0.12 ) );

			tp.Poly_midd.Points.Add( new Vector2( 0.1, 0.12 ) );

			tp.Poly_midd.Points.Add( new Vector2( 0.16, 0 ) );

			tp.Poly_midd.Points.Add( new Vector2( 0.19, 0 ) );


			// -----------------------------------------------------------------------
			// Punkte des rechten Arms (Oberseite). Die zugehörigen Punkte liegen im Koordinatenursprung auf! :
			// -----------------------------------------------------------------------
			tp.Poly_righ.Points.Add( new Vector2( 0, 0 ) );

			// The right arm starts at the origin and is shifted by the offset reached after the
			// last middle copy.
			tp.Poly_righ.Points.Add( new Vector2( 0.029, 0 ) );

			tp.Poly_righ.Points.Add( new Vector2( -0.001, 0.029 ) );

			tp.Poly_righ.Points.Add( new Vector2( -0.001, 0.122 ) );

			tp.Poly_righ.Points.Add( new Vector2( 0.031, 0.122 ) );

			tp.Poly_righ.Points.Add( new Vector2( 0.031, 0.08 ) );


			return tp;
		}

		/// <summary>
		/// Gibt die Scanlinie zurück, die die Oberfläche des Bleches beschreibt, das sich nach dem Falzen ergibt.
		/// Die Polygonpunkte
		/// - werden in der Reihenfolge gesetzt, in der sich die Bleche(!) so übereinander legen, dass das Blech links 
		///   unterhalb eines anderen Bleches liegt.
		/// - folgen der Spannrichtung der Bleche, wenn die Bleche übereinandergelegt werden (linkes Bleches befindet sich unten!).
		/// Die Linie ist links nach rechts gerichtet, wenn die Falznaht links auf der y-Achse liegt.
		/// </summary>
		/// <returns></returns>
		public Poly2 GetCrossSectionPoly( double sheetThickness	)
		{
			// Any failure returns a new empty Poly2 instead of a partial line.
			try
			{
				Poly2 ret = new Poly2();
				ret.Closed = false;
				// -----------------------------------------------------------------------
				// Linker Arm:
				// -----------------------------------------------------------------------
				for( int i = _left.Points.Count - 1; i >= 0; i-- )
				{
					// The left arm is added backwards, so the line runs from the arm's outer end
					// toward its origin point. Clones keep ret from sharing points with _left.
					ret.Points.Add( _left.Points[i].Clone() as Vector2 );
				}

				Vector2 offset = new Vector2();
				// With fewer than two middle points no copy is added, and the right arm keeps a
				// zero offset.
				if( _midd.Points.Count > 1 )
				{
					// letzter Punkt muss im 'Nullpunkt' der Profilgeometrie liegen, d.h. auf der y-Achse:
					//
					double lastPointx = _midd.Points[_midd.Points.Count - 1].x;
					// The offset starts at zero. With the example's pitch of
					// 0.19 and 10 segments, the copies start at x = 0, 0.19, … 1.71, and the
					// right arm is placed at x = 1.90.
					offset.x = 0;
					// -----------------------------------------------------------------------
					// Mittelteil: Standardelemente nach unten/unten verschoben!
					// -----------------------------------------------------------------------
					for( int i = 0; i < _cntMiddSegs; i++ )
					{
						for( int j = 0; j < _midd.Points.Count; j++ )
						{
							// Consecutive copies share a joint. In the example, (0.38, 0) ends one
							// copy and starts the next.
							ret.Points.Add( _midd.Points[j] + offset );
						}
						offset.x += lastPointx;
					}
				}
				// -----------------------------------------------------------------------
				// Rechte Haken:
				// -----------------------------------------------------------------------
				for( int i = 0; i < _righ.Points.Count; i++ )
				{					
					ret.Points.Add( _righ.Points[i] + offset );
				}

				//
				// nachhproces
				//
				ret.RemoveUnnecessaryPoints();


				return ret;
			}
			catch( System.Exception )
			{ }

			// default return
			return new Poly2();
		}
	}
}
