using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The application's documents and views (<see cref="Application.DocManager"/>): it makes,
	/// opens, saves and closes documents, makes their views and tells of each step.
	/// </summary>
	public interface IDocumentManager
	{
		event DocumentEventHandler DocumentCreated;

		event DocumentCancelEventHandler DocumentLoading;

		event DocumentEventHandler DocumentDeserialized;

		event DocumentEventHandler DocumentLoaded;

		event DocumentEventHandler DocumentBeforeWriting;

		event DocumentCancelEventHandler DocumentWriting;

		event DocumentEventHandler DocumentWritten;

		event DocumentCancelEventHandler DocumentClosing;

		event DocumentEventHandler DocumentClosed;

		event DocumentEventHandler ActiveDocumentChanged;

		event ViewEventHandler ViewCreated;

		event ViewCancelEventHandler ViewClosing;

		event ViewEventHandler ViewClosed;

		event ViewEventHandler ActiveViewChanged;

		event ViewEventHandler ViewVisibilityChanged;

		event FoilEventHandler ActiveFoilChanged;

		/// <summary>
		/// Raised after a view's active foil changed; the arguments name the view.
		/// </summary>
		event ViewEventHandler ActiveViewFoilChanged;

		void NewDocument();

		void NewDocument(bool callProjectStartCategorie, ProjectStartCategorie startCatPara);

		void OpenDocument(string fileName);

		bool OpenDocument(IWin32Window owner);

		bool SaveDocument(IWin32Window owner, Document doc, bool forceSaveAs);

		bool SaveDocument(IWin32Window owner, bool forceSaveAs);

		/// <summary>
		/// Saves every open document; true when the user cancelled (the rest are then not saved).
		/// </summary>
		bool SaveAllDocuments(IWin32Window owner);

		List<string> EmergencySaveAllDocuments();

		bool CloseDocument(IWin32Window owner);

		bool CloseDocument(IWin32Window owner, Document doc);

		bool IsClosingDocument(Document doc);

		void New2DView();

		void New3DView();

		void New3DFullscreenView();

		void NewGraphicsView(IView activeView, Guid parentToolID);

		void NewPerspectiveView(IView activeView, Guid parentToolID);

		void NewCustomView(Document doc, ViewMan viewMan, BView viewFoil, Icon icon);
	}
}
