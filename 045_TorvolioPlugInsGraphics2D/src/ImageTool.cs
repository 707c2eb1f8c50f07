using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
    /// Tool for the user to define/create a new ForeignImage
    /// </summary>
    public class ImageTool : RectTool
    {
        /// <summary>
        /// This holds the document's default image properties when found, otherwise a new set. Size
        /// and image path are written into this object.
        /// </summary>
        private readonly Image2DProperties imageProps;	// image properties for the image being created

        /// <summary>
        /// Constructors the image tool
        /// </summary>
        /// <param name="doc">The working document</param>
        /// <param name="foil">The foil used as working plane for the image</param>
        /// <param name="undoText">The localized undo text of this command</param>
        /// <param name="nPoints">The number of points to define the rectangle</param>
        /// <param name="rectType">The type of the rectangle (2 or 3D)</param>
        public ImageTool(Document doc, BFoil foil, string undoText, int nPoints, ToolRectangle.RectType rectType)
    : base(doc, foil, undoText, nPoints, rectType)
        {
            // redefine some values
            this.restrictToWorkingPlane = false;

            // look if the document already has default image properties
            this.imageProps = (Image2DProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseImage), 0);
            // The direct cast throws if the properties registered for BaseImage are of another
            // type.
            if (this.imageProps == null)
            {
                // create new ones
                this.imageProps = new Image2DProperties(typeof(BaseImage), 0, Filled2DType.Rectangle);
            }

            // set up the cursor icon
            if (this.cursor == null)
            {
                // A cursor is only created if the base constructor left none.
                this.CreateDefaultCursor(false);
            }
        }

        /// <summary>
        /// Called when something, here the tool, gets deactivated.
        /// Returns the result, which mostly tells if the tool or command
        /// was successful or canceled.
        /// </summary>
        /// <param name="result">Use this to return the result of the command or tool.</param>
        public override void OnDeactivate(Tool.Result result)
        {
            // call parent handler
            base.OnDeactivate(result);

            // clean-up the current image path
            this.imageProps.FillProps.ImagePath = null;
        }

        /// <summary>
        /// Asks the user to get a specified image file name and stores it
        /// as the image path of the fill properties
        /// </summary>
        /// <returns>true if file was OK/finally chosen.</returns>
        public bool GetFileName()
        {
            // open file selection dialog
            CyOpenFileDialog dlg = new CyOpenFileDialog(Torvolio.PrilaZo.IO.CyFileType.Image);
            // Cancelling the dialog returns false and leaves the current image path unchanged.
            if (dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
            {
                // get fill porperties
                Torvolio.CyGUI.Drawing.FillProperties fillProps = this.imageProps.FillProps;
                if (fillProps == null)
                {
                    return false;
                }
                // Try to load the image
                try
                {
                    // The path is stored relative to the image default paths when possible. A null
                    // result falls back to the full chosen path.
                    string relativePath = Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.Image].DefaultPaths.GetRelativePath(dlg.ChosenFile);
                    fillProps.ImagePath = relativePath ?? dlg.ChosenFile;
                }
                catch (OutOfMemoryException err)
                {
                    // No image of given image type!
                    Torvolio.PrilaZo.Logging.Log(this, new Torvolio.PrilaZo.BaseException("No valid image format.", err));
                    // This is reported as an invalid format, matching how GDI+ reports image files
                    // it cannot read.
                    return false;
                }
                catch (Exception err)
                {
                    // Other problems!
                    Torvolio.PrilaZo.Logging.Log(this, err);
                    return false;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Creates the instance of the BaseRect defined by the user
        /// We overwrite it to ask the user to define the image 
        /// </summary>
        /// <param name="viewSpecific">If true, the rect will be created view specific.</param>
        /// <param name="p1">First corner of the rectangle.</param>
        /// <param name="p2">Second corner of the rectangle.</param>
        /// <param name="p3">Third corner of the rectangle.</param>
        /// <param name="p4">Forth corner of the rectangle.</param>
        /// <param name="showUserMessage">Shows a message to the user if something goes wrong.</param>
        /// <returns>The created rectangle.</returns>
        protected override BaseRect CreateBaseRect(bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, bool showUserMessage)
        {
            // These are the two edge lengths measured from the first corner, toward p2 and toward
            // p4.
            double xLength = p1.GetDistanceTo(p2);
            double yLength = p1.GetDistanceTo(p4);
            // For a degenerate rectangle, null is returned and no image is created.
            if (Util.NearZero(xLength) || Util.NearZero(yLength))
            {
                if (showUserMessage)
                {
                    MessageBox.Show(null, ResourceHelper.GetString("msgBoxZeroSize"), ResourceHelper.GetString("strUserValidationTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                return null;	// no image/rectanlge with 0 size
            }
            this.imageProps.Height = xLength;
            this.imageProps.Width = yLength;
            BaseImage image = new BaseImage(document, viewSpecific, p1, p2, p3, p4, this.imageProps);
            return image;
        }
    }
}
