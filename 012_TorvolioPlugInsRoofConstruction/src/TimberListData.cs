/*
 * Holds the inputs for the timber list report: a collection of roofs and four lists of loose beams
 * (purlins, tie pieces, rafters and angle valleys), which the report writer reads through the
 * accessors below. The default constructor loads the report template, and the copy constructor,
 * CopyValuesTo and Clone pass the same collection objects along rather than copying their
 * contents. AddDialogPages hooks a single report page into the dialog tree.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Machines;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Common;
using Torvolio.CyGUI.Units;
using Torvolio.CyGUI.Units.Angle;
using Torvolio.CyGUI.Units.Surface;
using Torvolio.CyGUI.Units.Volume;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.RoofConstruction;
using Torvolio.PlugIns.RoofConstruction.Resources;
using FenviVan.MelvaTix.Elements.Beams;

namespace Torvolio.PlugIns.RoofConstruction {
	/// <summary>
	/// Key data container for common PDF report exports.
	/// </summary>
	[Serializable]
	public class TimberListData:ReportData {
		#region Fields
		/// <summary>
		/// Every constructor starts all five collections empty, but the setters and the copy paths
		/// can replace them with any list, null included.
		/// </summary>
		private BaseObjectCollList roofCollection = new BaseObjectCollList();

		private List<BeamPurlin> objsBeamPurlin = new List<BeamPurlin>();
		private List<BeamTiePiece> objsBeamTiePiece = new List<BeamTiePiece>();
		private List<BeamRafter> objsBeamRafter = new List<BeamRafter>();
		private List<BeamAngleValley> objsBeamAngleValley = new List<BeamAngleValley>();
		#endregion


		#region Constructors
		public TimberListData() {
			// Use report form for timber list.
			InitializeTemplateFile(ResourceHelper.GetString("strTimberListTemplateFile"));
		}

		public TimberListData(TimberListData source):base(source) {
			if(source == null) {
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TimberListData' object using a null reference.");
			}
			// Only references are assigned, so the copy and the source share these collections,
			// and adding a beam through one shows up in the other.
			roofCollection = source.roofCollection;
			objsBeamPurlin = source.objsBeamPurlin;
			objsBeamTiePiece = source.objsBeamTiePiece;
			objsBeamRafter = source.objsBeamRafter;
			objsBeamAngleValley = source.objsBeamAngleValley;
		}

		// For serialization.
		protected TimberListData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context):base(info, context) {
		}
		#endregion


		#region Methods

		/// <see cref="IDialogData.CopyValuesTo(ICyDialogData)" />
		public override void CopyValuesTo(CyDialogData destination) {
			// A null destination throws before anything is copied.
			if(destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			else if(destination == this) {
				// Copying an object onto itself would change nothing, so it returns early.
				return;
			}
			//else
			TimberListData d = destination as TimberListData;
			// The type check runs before base.CopyValuesTo, so a destination of the wrong type
			// throws with none of its values touched.
			if(!(destination is TimberListData)) {
				throw new BaseArgumentException("Parameter 'destination' is not of type 'TimberListData'.");
			}

			// Call base class copy.
			base.CopyValuesTo(destination);

			//fill in all available data
			d.roofCollection = this.roofCollection;
			// Like the copy constructor, this shares the list objects instead of duplicating them.
			d.objsBeamPurlin = objsBeamPurlin;
			d.objsBeamTiePiece = objsBeamTiePiece;
			d.objsBeamRafter = objsBeamRafter;
			d.objsBeamAngleValley = objsBeamAngleValley;
		}

		/// <see cref="IBaseObject.AddDialogPages(CyDialogPageArgs)" />
		public override bool AddDialogPages(CyDialogPageArgs args) {

			// Without args there is nowhere to attach the page, so it reports that no page was
			// added.
			if(args == null)
				return false;

			ReportDataPage page = new ReportDataPage();

			//set images
			page.ListImage = ResourceHelper.LoadBitmap("imgExport32");
			// The page is attached under the parent node when there is one, otherwise at the top
			// level of the page container.
			page.TreeImage = ResourceHelper.LoadBitmap("imgExport16");

			// Object reference
			page.SetDataReference(this);

			//add page node
			if(args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);

			return true;
		}

		//make shallow copy of current object
		public override object Clone() {
			// Because the copy constructor shares the collections, the clone is shallow: it has
			// its own fields but the same roof and beam lists.
			return new TimberListData(this);
		}
		#endregion


		#region Accessors
		public BaseObjectCollList RoofCollection {
			get { return roofCollection; }
			set { roofCollection = value; }
		}

		public List<BeamPurlin> BeamPurlins {
			get { return objsBeamPurlin; }
			set { objsBeamPurlin = value; }
		}

		public List<BeamTiePiece> BeamTiePieces {
			get { return objsBeamTiePiece; }
			set { objsBeamTiePiece = value; }
		}

		public List<BeamRafter> BeamRafters {
			get { return objsBeamRafter; }
			set { objsBeamRafter = value; }
		}

		public List<BeamAngleValley> BeamAngleValleys {
			get { return objsBeamAngleValley; }
			set { objsBeamAngleValley = value; }
		}
		#endregion
	}
}
