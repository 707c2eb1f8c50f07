using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A kind of project the user can start a new document with (offered by the plug-ins): its
	/// name, its start scale and the handler that makes the project's first view.
	/// </summary>
	public class ProjectStartCategorie
	{
		private readonly string startViewName;
		private readonly double startScale;
		private readonly bool is2DView;

		/// <summary>
		/// Makes the project's first view (<see cref="CreateProject"/>).
		/// </summary>
		public event ProjectStartCategorieEventHandler projectStartCategorieEventHandler;

		public ProjectStartCategorie(string startViewName, double startScale, bool is2DView)
		{
			this.startViewName = startViewName;
			this.startScale = startScale;
			this.is2DView = is2DView;
		}

		public string StartViewName
		{
			get { return this.startViewName; }
		}

		public double StartScale
		{
			get { return this.startScale; }
		}

		/// <summary>
		/// True for a project that starts with a 2D view (the start dialog then offers its scale).
		/// </summary>
		public bool Is2DView
		{
			get { return this.is2DView; }
		}

		/// <summary>
		/// Makes the first view of the project in the document; null when no handler makes one.
		/// </summary>
		public IView CreateProject(Document document, BFoil activeFoil, double scale)
		{
			ProjectStartCategorieEventHandler handler = this.projectStartCategorieEventHandler;
			return handler != null ? handler(document, activeFoil, scale) : null;
		}

		public override string ToString()
		{
			return this.startViewName;
		}
	}
}
