/*
 * Serializable export settings derived from RoomBookExportData whose default constructor sets its
 * template file from a resource string, while the copy and serialization constructors defer
 * entirely to the base. Clone goes through the copy constructor, so a clone keeps this type.
 */
using System;

using System.Text;
using System.Runtime.Serialization;

using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Quantities.Export
{
    [Serializable]
    public class RoomBookWoFlVExportData : RoomBookExportData
    {
        public RoomBookWoFlVExportData()
        {
            this.InitializeTemplateFile(ResourceHelper.GetString("strWoFlVTemplateFile"));
        }

        public RoomBookWoFlVExportData(RoomBookWoFlVExportData source)
            : base(source)
        {
        }

        protected RoomBookWoFlVExportData(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #region ICloneable Members

        public override object Clone()
        {
            return new RoomBookWoFlVExportData(this);
        }

        #endregion

        #region ICyDialogData Members

        /// <summary>
        /// Adds one RoomBookDataPage bound to this object, under the parent page node when one is
        /// given and otherwise at the container's top level. Returns false only for null args, and
        /// returns true without adding a page when showDialog is false.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            if (!this.showDialog)
                return true;

            RoomBookDataPage page = new RoomBookDataPage();
            page.Text = ResourceHelper.GetString("strRoomBookWoFlV");
            page.ListImage = ResourceHelper.LoadBitmap("imgWoFlVExport32");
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
        #endregion
    }
}
