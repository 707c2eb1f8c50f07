/*
 * Holds the settings for a roof edge list report: a collection of roof objects that moves between
 * objects through the copy constructor, Clone and CopyValuesTo. CreateRoofEdgeList builds a
 * per-story edge list from that collection and can show it in a preview dialog. AddDialogPages
 * hangs an export page and a preview page in the dialog tree, and the preview page's button calls
 * back into CreateRoofEdgeList. SortRoofEdges adds edge lengths, by edge type, into the RoofValues
 * accumulators declared at the end of the file, whose totals all start at zero.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Export;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// report parameters for the list of roof edges
	/// </summary>
	[Serializable()]
	public class RoofEdgeListData : ReportData
	{
        /// <summary>
        /// Roofs whose edges are listed; it starts empty, so a new object builds its list from no
        /// roofs at all.
        /// </summary>
        private BaseObjectCollList m_roofCollection = new BaseObjectCollList();
                
        public RoofEdgeListData()
		{
		}

        /// <summary>
        /// Copy constructor used by Clone. The base constructor handles the inherited values, and
        /// the roof collection field is then assigned from the source.
        /// </summary>
        public RoofEdgeListData(RoofEdgeListData source) : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a 'TimberListData' object using a null reference.");

            this.m_roofCollection = source.m_roofCollection;
        }

        /// <summary>
        /// Deserialization constructor. Nothing is read from info here, so m_roofCollection keeps
        /// the empty collection from its field initializer.
        /// </summary>
        protected RoofEdgeListData(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// Returns true when the list was built (and, with preview, the dialog was closed) and
        /// false when any step threw. A failure is only logged with its stack trace and is not
        /// passed on to the caller.
        /// </summary>
        public bool CreateRoofEdgeList(bool preview)
        {
            try
            {
                RoofEdgeListElements roofList = new RoofEdgeListElements(m_roofCollection);
                List<IxreTia.StoryWithRoofElements> list = roofList.GetRoofEdgeList();                
                if (preview)
                {
                    using (RoofEdgeListPreviewDlg dlg = new RoofEdgeListPreviewDlg(list))
                    {
                        dlg.ShowDialog();
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }
        
        /// <summary>
        /// Adds the length of the edge held in xyz.Tag to the RoofValues field chosen by the edge's
        /// TypeID. Each length is GetDistanceTo(P2), measured from the edge's start point to P2,
        /// and the fields only grow with each call.
        /// </summary>
        private void SortRoofEdges(RayXYZ xyz, ref RoofValues roofModel)
        {
            CyRoofEdge rE = xyz.Tag as CyRoofEdge;
            int type = rE.Info.TypeID;

            switch (type)
            {
                // TypeID 4 is counted whether or not the edge is active, and is split by rise. A
                // dz below 1e-08 (flat or falling) goes to vergeLeft, anything else to vergeRight;
                // for example, z 3.0 and P2.z 5.0 give dz 2.0, which is added to vergeRight.
                case 4:
                    {
                        double dz = rE.P2.z - rE.z;
                        double len = rE.GetDistanceTo(rE.P2);

                        if (dz < 1e-08)
                        {
                            roofModel.vergeLeft += len;
                        }
                        else
                        {
                            roofModel.vergeRight += len;
                        }
                    }
                    break;
                // The other listed types add only active edges; types 6 and 7 share the angle
                // total, and types 8 and 9 share the valley total.
                case 1:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.eaves += len;
                        }
                    }
                    break;
                case 2:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.ridge += len;
                        }
                    }
                    break;
                case 3:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.halfRidge += len;
                        }
                    }
                    break;
                
                case 6:
                case 7:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.angle += len;
                        }
                    }
                    break;
                
                case 8:
                case 9:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.valley += len;
                        }
                    }
                    break;
                // Types 5 and 10, like any TypeID not listed in the switch, add nothing.
                case 5:
                    break;
                case 10:
                    break;
                case 11:
                    {
                        if (rE.Info.IsActive)
                        {
                            double len = rE.GetDistanceTo(rE.P2);
                            roofModel.hole += len;
                        }
                    }
                break;
            }
        }

		/// <summary>
		/// Gets or sets the collection of roof elements
		/// </summary>
        public BaseObjectCollList RoofCollection
        {
            get { return m_roofCollection; }
            set { m_roofCollection = value; }
        }
		
		#region CyDialogData overrides

		/// <summary>
		/// copies the values from dialog data object to the this object 
		/// <see cref="CyDialogData.CopyValuesTo"/>
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// Checks run in order: null throws, the object itself returns without copying, and a
			// destination of any other type throws before any base values are touched.
			if (destination == null) 
            { 
                throw new BaseArgumentNullException("destination");
            }

			if (destination == this)
			{
				return;
			}

            RoofEdgeListData tData = destination as RoofEdgeListData;

            if (!(destination is RoofEdgeListData))
            {
                throw new BaseArgumentException("Parameter 'destination' is not of type 'TimberListData'.");
            }

			// Base values are copied first, then the roof collection, so the destination ends up
			// with both.
			base.CopyValuesTo(destination);
			tData.m_roofCollection = this.m_roofCollection;
		}

		/// <summary>
		/// creates and adds the user interface pages to the properties dialog
		/// <see cref="CyDialogData.AddDialogPages"/>
		/// </summary>
		public override bool AddDialogPages(CyDialogPageArgs args)
		{
			// A null args returns false and adds no pages.
			if (args == null)
				return false;

			// The export page is added first, then the preview page. Both go under ParentPageNode
			// when one is given, and at the top level of PageContainer otherwise.
			ReportDataPage exportPage = new ReportDataPage();
			exportPage.TreeImage = ResourceHelper.LoadBitmap("imgExport16.png", 16);
            exportPage.ListImage = ResourceHelper.LoadBitmap("imgExport32.png", 32);
            exportPage.SetDataReference(this);
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(exportPage);
            else
                args.PageContainer.PageNodes.Add(exportPage);

            RoofEdgeListPage newPage = new RoofEdgeListPage();
			newPage.TreeImage = ResourceHelper.LoadBitmap("imgPreviewList16.png", 16);
            newPage.ListImage = ResourceHelper.LoadBitmap("imgPreviewList32.png", 32);
            newPage.Text = ResourceHelper.GetString("strPreviewList");
            // Linking the page to this object lets its preview button call CreateRoofEdgeList on
            // it.
            newPage.SetDataReference(this);

            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(newPage);
            else
                args.PageContainer.PageNodes.Add(newPage);

			return true;
		}

		/// <summary>
		/// create a new object of identical type as the initialized object
		/// <see cref="UndoableData.Clone"/>
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			// Clone goes through the copy constructor, so the clone gets this object's roof
			// collection value.
			return new RoofEdgeListData(this);
		}
		#endregion CyDialogData overrides
	}

    /// <summary>
    /// Length accumulators for one named roof or dormer in a story; every total starts at 0 and
    /// only grows as edges are added.
    /// </summary>
    public class CommonValues
    {
        public double vergeLeft = 0;
        public double vergeRight = 0;
        public double eaves = 0;
        public double ridge = 0;
        public double halfRidge = 0;
        public double angle = 0;
        public double valley = 0;
        public double hole = 0;
        public string name = "";
        public string storyName = "";

        public CommonValues(string name, string story)
        {
            this.name = name;
            this.storyName = story;
        }
    }

    public class RoofValues : CommonValues
    {        
        /// <summary>
        /// Dormer totals are kept in their own entries, apart from the roof's own totals.
        /// </summary>
        public List<DormerValues> dormers = new List<DormerValues>();
        public RoofValues(string name, string story) : base(name, story)
        {            
        }
    }

    public class DormerValues : CommonValues
    {
        public DormerValues(string name, string story) : base(name, story)
        {
        }
    }
}
