    /*
     * Holds a flat roof's input geometry and derives its outer surface, plus the warning dialog
     * that reports a steep contour. The input is a contour polygon, a default overhang and a
     * per-edge overhang array. CreateSurface turns these into OutsidePoly: it shifts the edges of
     * a 2D copy of the contour by the overhang values, then projects every shifted vertex back
     * onto the contour's plane. Serialization here writes only the contour, the default overhang
     * and the overhang array, so OutsidePoly must be rebuilt with CreateSurface after loading.
     * Both copy paths end in the private CopyValuesTo, which duplicates the contour, the array and
     * the surface.
     */
    using System;
    using System.Runtime.Serialization;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using static Torvolio.CyMath.Util;
    using Torvolio.CyRoof;
    using Torvolio.PrilaZo;

    namespace FenviVan.MelvaTix.Elements.FlatRoof
    {
        [Serializable]
        public class FlatRoofProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, IAssignableObject
        {
            /// <summary>
            /// Assigned only in constructors; copies overwrite its points through CopyValuesFrom,
            /// so outside references to Contour remain valid.
            /// </summary>
            private readonly Poly3 contour;
            private double m_DefaultOverhang;
            /// <summary>
            /// Matched by index to the contour's edges when CreateSurface passes it to
            /// MoveEdgesParallelEx; the element's constructor fills it with one DefaultOverhang per
            /// contour point.
            /// </summary>
            private double[] m_OverhangList;
            private int m_CurrentSide;
            private const int AECPropertiesDataVersion = 1;

            public double DefaultOverhang
            {
                get => m_DefaultOverhang;
                set => m_DefaultOverhang = value;
            }

            public double[] OverhangList
            {
                get => m_OverhangList;
                set => m_OverhangList = value;
            }

            public int CurrentSide
            {
                get => m_CurrentSide;
                set => m_CurrentSide = value;
            }

            public CyRoofSurface OutsidePoly

            {
                get => m_roofSurface;
                set => m_roofSurface = value;
            }

            /// <summary>
            /// The initializer also runs for the deserializing constructor, so a loaded instance
            /// starts with an empty surface until CreateSurface runs.
            /// </summary>
            private CyRoofSurface m_roofSurface = new CyRoofSurface();

            public FlatRoofProperties() : base(typeof(FlatRoofElement), 0)
            {
                DataVersion = AECPropertiesDataVersion;
                contour = new Poly3();
            }

            protected FlatRoofProperties(FlatRoofProperties source) : base(source)
            {
                DataVersion = AECPropertiesDataVersion;
                // The contour must exist before CopyValuesTo runs, because that method copies into
                // destination.contour instead of assigning it.
                contour = new Poly3(source.contour);
                source.CopyValuesTo(this, true);
            }

            protected FlatRoofProperties(SerializationInfo info, StreamingContext context) : base(info, context)
            {
                // These keys must match the ones written in GetObjectData, or loading fails.
                contour = (Poly3)info.GetValue("Contour", typeof(Poly3));
                m_DefaultOverhang = (double)info.GetValue("defaultOverhang", typeof(double));
                m_OverhangList = (double[])info.GetValue("overhangList", typeof(double[]));
            }

            public override object Clone()
            {
                // Created a deep copy
                return new FlatRoofProperties(this);
            }

            public override void GetObjectData(SerializationInfo info, StreamingContext context)
            {
                // Stamps the current data version before the base class writes its values.
                DataVersion = AECPropertiesDataVersion;
                // Adds base class properties.
                base.GetObjectData(info, context);
                info.AddValue("Contour", contour);
                info.AddValue("defaultOverhang", m_DefaultOverhang);
                info.AddValue("overhangList", m_OverhangList);
            }

            public override void CopyValuesTo(CyDialogData destination)
            {
                if (destination == null)
                    throw new BaseArgumentNullException(nameof(destination));
                // Copying onto itself would do no useful work, so it returns early.
                if (ReferenceEquals(destination, this))
                    return;
                // A wrong type gives null here, which the check below rejects.
                var dest = destination as FlatRoofProperties;
                if (dest == null)
                    throw new BaseArgumentException($"Parameter has not type '{nameof(FlatRoofProperties)}'.", nameof(destination));
                // Now copy base class props.
                base.CopyValuesTo(dest);
                // Base values are copied first, then this class's own fields.
                CopyValuesTo(dest, false);
            }

            /// <summary>
            ///   Reconstructs references after copy.
            /// </summary>
            public override void OnReconstructReferences()
            {
                base.OnReconstructReferences();
            }

            public Poly3 Contour => contour;

            #region ICyDialogPageProvider implementation

            /// <summary>
            ///   Adds pages to a property dialog.
            /// </summary>
            /// <param name="args">CyDialogPageArgs instance.</param>
            /// <returns>true on success, otherwise false.</returns>
            public bool AddDialogPages(CyDialogPageArgs args)
            {
                if (args == null)
                    return false;
                var eventArgs = new AddDialogPagesEventArgs(args);
                // Both events get the same args object, so pages added by handlers of the first
                // event are visible to handlers of the second.
                FireAddingDialogPages(eventArgs);
                FireAddedDialogPages(eventArgs);
                return true;
            }

            #endregion ICyDialogPageProvider implementation

            #region ICyDialogDefaultsProvider implementation

            public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
            {
                // Any non-null category counts as success; no values are read into this instance.
                if (eventArgs.ConfigCategory == null)
                    return false;
                return true;
            }

            public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
            {
                var category = eventArgs.ConfigCategory;
                if (category == null)
                    return false;
                return category.Configuration.PersistChanges();
            }

            #endregion ICyDialogDefaultsProvider implementation

            #region IAssignableObject Members

            public void OnAssignedProperties(params object[] parameters)
            {
            }

            #endregion IAssignableObject Members

            #region Class properties

            /// <summary>
            /// Returns the angle in radians between the contour plane's normal and the vertical
            /// axis, from 0 for a level plane up to π/2. Example: normal (0, 0.6, 0.8) gives
            /// Atan2(0.6, 0.8) ≈ 0.6435 rad ≈ 36.87°. A horizontal normal part below 1e-06
            /// short-circuits to 0.
            /// </summary>
            public double CalcPitch()
            {
                var normal = Contour.GetPolygonPlane().Normal;
                var height = Math.Sqrt(normal.x * normal.x + normal.y * normal.y);
                if (height < 1e-06)
                    return 0.0;
                var horizontal = Math.Abs(height);
                var vert = Math.Abs(normal.z);
                var angle = Math.Atan2(horizontal, vert);
                return angle;
            }

            public void CreateSurface()
            {
                var surface_Poly2 = new Poly2(Contour, AxisType.Y);
                // OverhangList must hold one value per contour edge before this call.
                surface_Poly2.MoveEdgesParallelEx(OverhangList);
                var plane = Contour.GetPolygonPlane();
                // Normal times D gives a point on the plane, which is used together with the
                // normal for the vertical projection.
                var point = plane.Normal * plane.D;
                var dir = plane.Normal;
                var outsideee = new CyRoofSurface();
                foreach (var vertex in surface_Poly2.Points)
                {
                    var intersection = Vector3.PiercingVertialWidthPlane(new Vector3(vertex), point, dir);
                    // A vertex whose vertical line misses the plane is skipped, so the surface can
                    // have fewer points than the contour.
                    if (intersection != null)
                    {
                        var info = new CyRoofEdgeInfo(outsideee, 3);
                        var entry = new CyRoofEdge(intersection.x, intersection.y, intersection.z, info);
                        outsideee.Add(entry);
                    }
                }

                outsideee.Closed = true;
                // The new surface replaces the old one instead of updating it, so earlier
                // references keep the previous geometry.
                OutsidePoly = outsideee;
            }

            private void CopyValuesTo(FlatRoofProperties destination, bool b)
            {
                destination.contour.CopyValuesFrom(contour);
                destination.m_DefaultOverhang = m_DefaultOverhang;
                // The array is cloned so that later edits on either instance are not shared; a
                // null array stays null.
                destination.m_OverhangList = m_OverhangList?.Clone() as double[];

                // A missing surface on the destination is recreated first, so that CopyValuesFrom
                // has a target.
                if (destination.m_roofSurface == null)
                    destination.m_roofSurface = new CyRoofSurface();
                destination.m_roofSurface.CopyValuesFrom(m_roofSurface);
            }

            #endregion Class properties
        }

        public class FlatRoofWarning1055 : System.Windows.Forms.Form
        {
            private System.ComponentModel.IContainer components;
            private System.Windows.Forms.Button btOK;
            private System.Windows.Forms.Label lbMessage;
            private System.Windows.Forms.CheckBox chkDontCallAgain;

            public FlatRoofWarning1055()
            {
                InitializeComponent();
            }

            public FlatRoofWarning1055(string msg, string caption)
            {
                InitializeComponent();
                this.Text = caption;
                lbMessage.Text = msg;
            }

            /// <summary>
            /// Inverts the "don't call again" box: it is true unless the user ticked it.
            /// </summary>
            public bool CallAgain => !chkDontCallAgain.Checked;

            protected override void Dispose(bool disposing)
            {
                // Disposes child components only on an explicit dispose; the null check covers the
                // case where no container was created.
                if (disposing)
                    components?.Dispose();
                base.Dispose(disposing);
            }

            /// <summary>
            /// Required method for Designer support - do not modify
            /// the contents of this method with the code editor.
            /// </summary>
            private void InitializeComponent()
            {
                var resources = new System.ComponentModel.ComponentResourceManager(typeof(FlatRoofWarning1055));
                this.btOK = new System.Windows.Forms.Button();
                this.lbMessage = new System.Windows.Forms.Label();
                this.chkDontCallAgain = new System.Windows.Forms.CheckBox();
                this.SuspendLayout();
                // btOK
                resources.ApplyResources(this.btOK, "btOK");
                this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.btOK.Name = "btOK";
                this.btOK.UseVisualStyleBackColor = true;
                // lbMessage
                resources.ApplyResources(this.lbMessage, "lbMessage");
                this.lbMessage.Name = "lbMessage";
                // chkDontCallAgain
                resources.ApplyResources(this.chkDontCallAgain, "chkDontCallAgain");
                this.chkDontCallAgain.Name = "chkDontCallAgain";
                this.chkDontCallAgain.UseVisualStyleBackColor = true;
                // $this
                resources.ApplyResources(this, "$this");
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.Controls.Add(this.chkDontCallAgain);
                this.Controls.Add(this.lbMessage);
                this.Controls.Add(this.btOK);
                this.MaximizeBox = false;
                this.MinimizeBox = false;
                this.Name = "FlatRoofWarning1055";
                this.ShowIcon = false;
                this.ResumeLayout(false);
                this.PerformLayout();
            }
        }
    }
