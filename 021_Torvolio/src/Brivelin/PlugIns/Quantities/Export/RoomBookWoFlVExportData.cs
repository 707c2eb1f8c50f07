/*
 * Export settings for a room book with WoFlV areas. They add a RoomBookDataPage to the export
 * dialog and link it to themselves, so the page edits this object's room selection. A new instance
 * loads its template file name from resources; copies and deserialized instances take their state
 * from the base class.
 */
#region Using

using System;
using System.Data;
using System.Drawing;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Serialization;
using Brivelin.CyMath;
using Brivelin.CyMath.Geometry3D;
using Brivelin.CyCore;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.PlugIns;
using Brivelin.CyGUI;

#endregion

namespace Brivelin.PlugIns.Quantities.Export
{
    #region Data-Class RoomBookWoFlVExportData

    [Serializable()]
    public class RoomBookWoFlVExportData : RoomBookExportData
    {

        #region Constructors


        public RoomBookWoFlVExportData()
        {
            GetTemplateFile(ResourceHelper.GetString("strWoFlVTemplateFile"));
        }

        public RoomBookWoFlVExportData(RoomBookWoFlVExportData source)
            : base(source)
        {
        }

        protected RoomBookWoFlVExportData(System.Runtime.Serialization.SerializationInfo info,
                          System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Clone goes through the copy constructor, so the clone keeps the runtime type
        /// RoomBookWoFlVExportData.
        /// </summary>
        public override object Clone()
        {
            return new RoomBookWoFlVExportData(this);
        }

        #endregion Constructors

        /// <summary>
        /// Returns false only for null args; with showDialog false it returns true without adding a
        /// page. Otherwise the page goes under args.ParentPageNode when one is given, or else at
        /// the top level of args.PageContainer.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // If something fails, return false to avoid other plug-ins or the program from adding their pages
            if (args == null)
                return false;
            // If no dialog page shall be created, return true to avoid other plug-ins or the program from adding pages
            if (!showDialog)
                return true;

            // The parameterless constructor builds the page's controls at once.
            RoomBookDataPage page = new RoomBookDataPage();

            page.Text = ResourceHelper.GetString("strRoomBookWoFlV");
            page.ListImage = (Image)ResourceHelper.LoadBitmap("imgWoFlVExport32");
            page.TreeImage = null;
            
            page.SetDataReference(this);

            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }

            return true;
        }
    }

    #endregion Data-Class RoomBookWoFlVExportData
}
