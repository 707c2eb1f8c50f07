namespace FenviVan.MelvaTix.Tools
{
	using Torvolio.CyCore.Tools;
	using System;
	
	/// <summary>
	/// Flags für CursorMulti3D
	/// </summary>
	[Flags]
	public enum CursorMulti3DFlags
	{
		/// <summary>
		/// Soll die Fläche unterhalb des Cursors selektiert werden?
		/// </summary>
		surfaceUnderCursor = 1,
		/// <summary>
		/// Balken wählen ?
		/// </summary>
		beam = 2,
		/// <summary>
		/// Fadenkreuz unendlich ?
		/// </summary>
		crosswire = 4,
		/// <summary>
		/// Dachcursor für ein Polygonfläche zuständig ?
		/// </summary>
		polygon = 8,
		/// <summary>
		/// Dachcursor fürn Rechteck zuständig ?
		/// </summary>
		rect = 16,
		/// <summary>
		/// Balkenobjekte erkennen und anzeigen?
		/// </summary>
		beamWireframe = 32,
		/// <summary>
		/// Pfeil auf den Startpunkt des Dachobjektes zeichnen
		/// Dachcursor und Wandauswahlcursor müssen die selben Flags haben
		/// </summary>
		beamArrowOnEnd = 64,
		/// <summary>
		/// Select the edge under the cursor.
		/// </summary>
		edgeUnderCursor = 128,
		/// <summary>
		/// Pfeil auf den Startpunkt des Dachobjektes zeichnen, und
		/// es werden nur Parallele Kanten beim Hervorheben berücksichtigt
		/// Balken Planarbeam, etc.
		/// </summary>
		edgeAndParaEdge = 256,
		/// <summary>
		/// und wird gelotet Datenpunkt Kante
		/// </summary>
		edgeAndPlumbEdge = 512,
		/// <summary>
		/// The beam is given by two points.
		/// </summary>
		beamTwoPoints = 1024,
		/// <summary>
		/// kein Gummiband
		/// </summary>
		noRubberBand = 2048,
		/// <summary>
		/// Erkennt Dachflächen unterhalb des Cursors
		/// </summary>
		roofUnderCursor = 4096,
		/// <summary>
		/// Fadenkreuz
		/// </summary>
		crossWireBox = 8192
	}
}
