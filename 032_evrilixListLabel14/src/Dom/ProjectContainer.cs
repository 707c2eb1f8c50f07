/*
 * Wraps a report project reached through the core's object model. Open asks the core to open a
 * file of this instance's fixed project type and keeps the returned handle. Close clears the
 * handle and closes the core project only if this instance opened it. Sub-objects such as
 * settings, objects, variables and layout are built on first access and cached. ResetInformation
 * drops that cache and runs on every Open and GetFromParent, so wrappers from an earlier project
 * are not handed out again. Most getters return null while the handle is zero, and the three
 * subclasses only fix the project type to list, label or card.
 */
using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Base class for report projects accessed through the object model.
	/// </summary>
	public abstract class ListLabelDomProjectBase : ListLabelDomItem
	{
		/// <summary>
		/// Set only by a successful Open. Save and Close test it, so a project taken over through
		/// GetFromParent is never saved or closed by this instance.
		/// </summary>
		private bool projectLoaded;
		private LlProject currentProjectType;

		private ListLabelDomPropertySettings settings;
		private ListLabelDomCollectionObjectBases objectCollection;
		private ListLabelDomCollectionUserVariables userVariableCollection;
		private ListLabelDomCollectionSumVariables sumVariableCollection;
		private ListLabelDomCollectionProjectParameters projectParameterCollection;
		private ListLabelDomPropertyLayoutBase layout;
		private ListLabelDomCollectionRegions regions;
		private ListLabelDomCollectionLayers layerCollection;
		private ListLabelDomCollectionTemplates templateCollection;

		#region --- Constructors ---
		protected ListLabelDomProjectBase(ListLabel parentComponent, LlProject projectType):base(parentComponent, 0)
		{
			// Every Open overload passes this type to the core, so one instance always opens
			// projects of the same kind.
			this.currentProjectType = projectType;
		}

		/// <summary>
		/// The finalizer does not close the project; the core is not called from the finalizer thread.
		/// </summary>
		~ListLabelDomProjectBase()
		{
		}
		#endregion
		
		/// <summary>
		/// Closes any project this instance opened and clears the cached wrappers. It then adopts
		/// whatever project the core currently holds. projectLoaded stays false here, so Save and
		/// Close leave that project alone.
		/// </summary>
		public void GetFromParent()
		{
			this.Close();
			this.ResetInformation();
			domHandle = this.internalParentComponent.Core.LlDomGetProject();
		}

		public void Open(String projectFile, LlDomFileMode fileMode)
		{
			Open(projectFile, fileMode, LlDomAccessMode.ReadWrite, false);
		}

		public void Open(String projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode)
		{
			Open(projectFile, fileMode, accessMode, false);
		}

		public void Open(String projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode, bool ignoreErrors)
		{
			// Maps true to OpenWithNoError and false to no extra flag; the other overloads default
			// to read-write access without it.
			Open(projectFile, fileMode, accessMode, (ignoreErrors ? LlDomSettings.OpenWithNoError :  0));
		}

		public void Open(String projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode, LlDomSettings settings)
		{
			this.Close();
			this.ResetInformation();
			// File mode, access mode and settings are OR-ed into one integer flag word. The
			// previous project is closed first, so the core never has two open through this
			// instance.
			this.internalParentComponent.Core.LlProjectOpen(this.currentProjectType, projectFile, (int)fileMode | (int)accessMode | (int)settings);
			this.domHandle = this.internalParentComponent.Core.LlDomGetProject();
			this.projectLoaded = true;
		}

		public void Save()
		{
			// The empty path is passed straight to the core. If no project was opened here, the
			// call is skipped silently.
			if (this.projectLoaded) this.internalParentComponent.Core.LlProjectSave("");
		}

		public void Save(String projectFile)
		{
			if (this.projectLoaded) this.internalParentComponent.Core.LlProjectSave(projectFile);
		}

		public void Close()
		{
			// The handle is cleared even when projectLoaded is false, so the getters return null
			// after Close in every case.
			domHandle = 0;
			if (this.projectLoaded)
			{
				this.internalParentComponent.Core.LlProjectClose();
				this.projectLoaded = false;
			}
		}
		
		public string DesignerRedraw
		{
			set 
			{
				try 
				{
					// A ListLabelException from the core is swallowed, so assigning this never
					// throws for that reason.
					this.SetProperty("DesignerRedraw", value);
				}
				catch (ListLabelException) 
				{
				} // ignore errors, this command is obsolete
			}
		}
		#region Properties

		public ListLabelDomPropertySettings Settings
		{
			get {
				if (domHandle == 0) return null;
				// The wrapper is created once per handle. After Open or GetFromParent it is
				// rebuilt, because ResetInformation has set the field back to null.
				if (this.settings == null) this.settings = new ListLabelDomPropertySettings(this.GetObject("Settings"));
				return this.settings;
			}
		}
		
		public ListLabelDomCollectionObjectBases Objects
		{
			get 
            {
                if (domHandle == 0) return null;
				if (this.objectCollection == null) this.objectCollection = new ListLabelDomCollectionObjectBases(this.GetObject("Objects"));
				return this.objectCollection;
			}
		}

		public ListLabelDomCollectionUserVariables UserVariables
		{
			get 
            {
                if (domHandle == 0) return null;
				if (this.userVariableCollection == null) this.userVariableCollection = new ListLabelDomCollectionUserVariables(this.GetObject("UserVars"));
				return this.userVariableCollection;
			}
		}

		public ListLabelDomCollectionSumVariables SumVariables
		{
			get {
				if (domHandle == 0) return null;
				if (this.sumVariableCollection == null) this.sumVariableCollection = new ListLabelDomCollectionSumVariables(this.GetObject("SumVars"));
				return this.sumVariableCollection;
			}
		}

		public ListLabelDomCollectionProjectParameters ProjectParameters
		{
            get {
                if (domHandle == 0) return null;
				if (this.projectParameterCollection == null) this.projectParameterCollection = new ListLabelDomCollectionProjectParameters(this.GetObject("ProjectParameters"));
				return this.projectParameterCollection;
			}
		}

		public ListLabelDomPropertyLayoutBase Layout
		{
			get {
                if (domHandle == 0) return null;
				if (this.layout == null) this.layout = new ListLabelDomPropertyLayoutBase(this.GetObject("Layout"));
				return this.layout;
			}
		}

		/// <summary>
		/// Must run whenever the handle changes. Without it the cached wrappers would keep
		/// addressing objects of the previous project.
		/// </summary>
		public virtual void ResetInformation()
		{
			this.settings = null;
			this.objectCollection = null;
			this.userVariableCollection = null;
			this.sumVariableCollection = null;
			this.projectParameterCollection = null;
			this.regions = null;
			this.layerCollection = null;
			this.templateCollection = null;
			this.layout = null;
		}

		public string UserData
		{
			// Only the getter checks for a zero handle. The setter always forwards to SetProperty.
			get  { if (domHandle == 0) return null; return this.GetProperty("UserData"); }
			set { this.SetProperty("UserData", value); }
		}

		public string PageRanges
		{
			get 
			{
				try
				{
					return this.GetProperty("PageRanges");
				}
				catch (ListLabelException) 
				{
					// A project without this property yields an empty string instead of an
					// exception.
					return ""; // ignore errors, property not present in report
				}
			}
			set { this.SetProperty("PageRanges", value); }
		}

		[System.ComponentModel.Browsable(false)]
		public string Changed
		{
			get 
			{
				// Checking for the property first means an absent Changed gives null rather than a
				// core error.
				if ( this.PropertyExists("Changed") )
				{
					return this.GetProperty("Changed");
				}
				else
				{
					return null;
				}
			}
		}
		
		public ListLabelDomCollectionRegions Regions
		{
			get
			{
                if (domHandle == 0) return null;
				if (this.regions == null) this.regions = new ListLabelDomCollectionRegions(this.GetObject("Regions"));
				return this.regions;
			}
		}

		public ListLabelDomCollectionLayers Layers
		{
			get
			{
                if (domHandle == 0) return null;
				if (this.layerCollection == null) this.layerCollection = new ListLabelDomCollectionLayers(this.GetObject("Layers"));
				return this.layerCollection;
			}
		}

		public ListLabelDomCollectionTemplates ProjectTemplates
		{
			get
			{
                if (domHandle == 0) return null;
				if (this.templateCollection == null) this.templateCollection = new ListLabelDomCollectionTemplates(this.GetObject("ProjectTemplates"));
				return this.templateCollection;

			}
		}
		#endregion
	}

	public class ListLabelDomProjectList : ListLabelDomProjectBase
	{
		/// <summary>
		/// Fixes the project type to List, so Open always opens list projects.
		/// </summary>
		public   ListLabelDomProjectList(ListLabel parentComponent):base(parentComponent, LlProject.List)
		{
		}

	}

	public class ListLabelDomProjectLabel : ListLabelDomProjectBase
	{
		public  ListLabelDomProjectLabel(ListLabel parentComponent):base(parentComponent, LlProject.Label)
		{
		}

	}

	public class ListLabelDomProjectCard : ListLabelDomProjectBase
	{
		public  ListLabelDomProjectCard(ListLabel parentComponent):base(parentComponent, LlProject.Card)
		{
		}

	}
}
