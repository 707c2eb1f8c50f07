namespace FenviVan.MelvaTix.Elements
{
	using Torvolio.CyMath;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyNcStruct;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Wall;
	using FenviVan.MelvaTix.Elements.Common;

	/// <summary>
	/// Basis Schnittstelle für alle BarNcBaseElement Elemente
	/// </summary>
	public interface IBarNcBaseElement
	{
		/// <summary>
		/// Setzt das Manuel-Flag
		/// </summary>
		/// <param name="flag"></param>
		void SetManuel(ComponentManuelFlags flag);

		/// <summary>
		/// Aufruf um eine geometriändrung zu erzeugen.
		/// </summary>
		void CallUpdateModifiedObjectChanged();

		/// <summary>
		/// Erzeugt eine Box aus der Geometrie
		/// </summary>
		/// <param name="matrix">Matrix der Box</param>
		/// <param name="boxSize">Größe der Box in XYZ.</param>
		/// <returns>false, wenn ein fehler aufgetreten ist</returns>
		bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize);



		/// <summary>
		/// Liefert die Geometrie-Parameter die Verschnitte des übergebenen Objektes haben. 
		/// </summary>
		/// <param name="matrix">Lokales Achsensystem des BeamZuschnittBox</param>
		/// <param name="boxSize">Benötigter Platz, um den Verschnitt auszuschneiden.</param>
		/// <returns>false, wenn ein Fehler aufgetreten ist.</returns>
		bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize, Vector3 refPoint, ref bool onBegin);


		/// <summary>
		/// Erzeugt ein ViewObj-Element von BarNcBaseElement Elemente
		/// </summary>
		void CreateBarNcBaseElementViewObject();
	

		/// <summary>
		/// and with this edits
		/// </summary>
		bool HasEdits();
	

		/// <summary>
		/// remove an edit
		/// </summary>
		bool RemoveEdits(NcNode bough);

		/// <summary>
		/// The 3D tool of the element.
		/// </summary>
		Tool Tool3D { get; }

		/// <summary>
		/// Der Pfad im BoughTree
		/// </summary>
		NcNode Bough { get; set; }

		/// <summary>
		/// Zugriff auf das Dokument
		/// </summary>
		Document Document { get; set; }


		/// <summary>
		/// IBarNcBaseProperties WPF Schnittstelle.
		/// </summary>
		IBarNcBaseProperties IBarNcBaseProperties { get; }
	}
}
