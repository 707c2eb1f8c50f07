/*
 * Edits the settings held in a TerrainBorderProperties object: the profile type, the height, width
 * and segment length, the create flag, the materials, the texture transform and the profile face.
 * UpdateDialogData copies values between the controls and that object in either direction. The
 * event handlers change the face directly by rotating, scaling, loading it from a file or
 * rebuilding it. The inherited updatingDialogData flag is set around programmatic control writes,
 * so handlers that react to control changes return early instead of feeding the values back into
 * the face.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.Terrain {
   public partial class TerrainBorderPropertiesPage : CyUserDialogPage {
      /// <summary>
      /// Container released in Dispose when disposing is true.
      /// </summary>
      private IContainer c = null;
      private NumericEditor d;
      private NumericEditor f;
      private GroupBox g;
      private Label h;
      private Label i;
      private GroupBox j;
      private Label k;
      private Button l;
      private Button m;
      private Button n;
      private Button o;
      private Button p;
      private Button q;
      private SketchProfile r;
      private Label s;
      private CatalogFileSelector t;
      private Label u;
      private ComboBox v;
      private Label w;
      private Label aa;
      private AECMaterialSelector ab;
      private TextureTransformSelector ac;
      private NumericEditor ad;
      private Label ae;
      private CheckBox af;
      private Panel ag;
      private TerrainBorderProperties ah;

        public TerrainBorderPropertiesPage()
            : this(false) {
        }

        /// <summary>
        /// With preInitialize true only the size and caption are read from resources, and the
        /// controls are built later by PostInitialize.
        /// </summary>
        public TerrainBorderPropertiesPage(bool preInitialize) {
            if (preInitialize) {
                preInitialized = true;
                ComponentResourceManager resources = new ComponentResourceManager(typeof(TerrainBorderPropertiesPage));
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
            } else {
                InitializeComponent();
            }
        }

        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (c != null) {
                    c.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e) {
            // When Data is not a TerrainBorderProperties, ah stays null and UpdateDialogData later
            // returns Disable.
            ah = Data as TerrainBorderProperties;
            if (ah != null) {
                if (ah.Materials.Count > 0) {
                    ab.InitializeSelection(ah.Materials, 0);
                }

                t.FileTypeCategory = IOManager.IOCategories[AECCategoryType.ProfileFrames];
                // Only the first entry of TextureTransformList is bound to the selector.
                ac.TextureTransform = ah.TextureTransformList[0];
            }

            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// With updateDialogData false the object's values go into the controls and Update is
        /// returned; with true the control values go into the object and Changed is returned. A
        /// nested call while a copy is running returns NothingUpdated.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
            if (updatingDialogData) {
                return UpdateDialogDataResult.NothingUpdated;
            }
            updatingDialogData = true;
            if (ah == null) {
                updatingDialogData = false;
                return UpdateDialogDataResult.Disable;
            }
            UpdateDialogDataResult result;
            if (!updateDialogData) {
                v.SelectedIndex = (int)ah.ProfileType;
                f.Value = ah.Height;
                d.Value = ah.Width;
                // A segment length whose absolute value is at most 0.00001 is shown as 0.5, so 0
                // shows 0.5 while 0.2 and -0.3 show as they are.
                ad.Value = Util.Abs(ah.SegmentLength) > 0.00001 ? ah.SegmentLength : 0.5;
                af.Checked = ah.Create;
                result = UpdateDialogDataResult.Update;
            } else {
                // The combo box index is cast straight to ProfileType, so the list items must
                // follow the enum order.
                ah.ProfileType = (ProfileType)v.SelectedIndex;
                ah.SegmentLength = ad.Value;
                ah.Create = af.Checked;
                ah.Height = f.Value;
                ah.Width = d.Value;
                result = UpdateDialogDataResult.Changed;
            }

            // In both directions, the Complex-only group and the create-dependent panel are
            // re-enabled from the current control state.
            r.Profile = ah.Face;
            j.Enabled = v.SelectedIndex == (int)ProfileType.Complex;
            ag.Enabled = af.Checked;
            updatingDialogData = false;
            return result;
        }

        protected override void OnDialogPageChanged(object sender, System.EventArgs e) {
            base.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Rotates the face by e radians about its bounding-box center, then shows the new box
        /// size. For example, turning a 2 by 1 face by a quarter turn shows width 1 and height 2.
        /// The guard keeps at from rescaling the face from these writes.
        /// </summary>
        private void ak(double e) {
            if (updatingDialogData) {
                return;
            }

            BBox2 x = ah.Face.GetBBox();
            ah.Face.Rotate(x.GetCenter(), e);
            x = ah.Face.GetBBox();
            updatingDialogData = true;
            f.Value = x.Height;
            d.Value = x.Width;
            updatingDialogData = false;
            OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Finds a loader for the chosen file by its extension in the profile-frame category. It
        /// then copies the loaded profile into the existing face, or wraps it in a new Profile2,
        /// and shows the face's box size.
        /// </summary>
        private void al(object e, FileChangedEventArgs x) {
            if (updatingDialogData) {
                return;
            }

            if (ah == null) {
                ah = Data as TerrainBorderProperties;
            }

            if (ah == null) {
                return;
            }

            IFileTypeCategory y =
               IOManager.IOCategories[AECCategoryType.ProfileFrames];
            if (y != null) {
                if (y.IORegister.FindLoaderByExtension(x.FileName) is ProfileLoader z) {
                    if (z.Load(x.FileName) is Profile2 @as) {
                        if (ah.Face != null) {
                            ah.Face?.CopyValuesFrom(@as);
                        } else {
                            ah.Face = new Profile2(@as);
                        }

                        BBox2 bf = ah.Face.GetBBox();
                        updatingDialogData = true;
                        d.Value = bf.Width;
                        f.Value = bf.Height;
                        updatingDialogData = false;
                        OnDialogPageChanged(e, x);
                    }
                }
            }
        }

        /// <summary>
        /// The six button handlers rotate by plus or minus 90, 45 or 30 degrees.
        /// </summary>
        private void am(object e, System.EventArgs x) {
            ak(Math.PI / 2.0);
        }

        private void an(object e, System.EventArgs x) {
            ak(Math.PI / 4.0);
        }

        private void ao(object e, System.EventArgs x) {
            ak(Math.PI / 6.0);
        }

        private void ap(object e, System.EventArgs x) {
            ak(-(Math.PI / 2.0));
        }

        private void aq(object e, System.EventArgs x) {
            ak(-(Math.PI / 4.0));
        }

        private void ar(object e, System.EventArgs x) {
            ak(-(Math.PI / 6.0));
        }

        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e) {
            base.OnFinishingDialogPage(sender, e);
        }

        /// <summary>
        /// Completes construction deferred by the preInitialize constructor.
        /// </summary>
        public override void PostInitialize() {
            base.PostInitialize();
            InitializeComponent();
        }

        /// <summary>
        /// Scales the face by the ratio of each edited value to the stored size. For example, a
        /// width of 2 edited to 3 scales x by 1.5. ah.Width and Height are not updated here.
        /// </summary>
        private void at(object e, System.EventArgs x) {
            if (updatingDialogData) {
                return;
            }

            double  y = d.Value / ah.Width;
            double z = f.Value / ah.Height;
            ah.Face.Scale(new Vector2(y, z));
            OnDialogPageChanged(e, x);
        }

        /// <summary>
        /// Changing the profile type rebuilds the face through CreateFace(true).
        /// </summary>
        private void au(object e, System.EventArgs x) {
            if (updatingDialogData) {
                return;
            }

            ah.ProfileType = (ProfileType)v.SelectedIndex;
            ah.CreateFace(true);
            OnDialogPageChanged(e, x);
        }
  }
}
