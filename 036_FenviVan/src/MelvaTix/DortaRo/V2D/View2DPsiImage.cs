/*
 * Renders CyCore objects off screen. Init builds a private Document with one BView2D foil, a
 * ViewManGraphics and a ViewMap2DPreview, all tied to ViewPsiImage, a hidden Form that implements
 * IView so the map has a view to draw for. Objects come in through the Add overloads: each
 * BaseObject gets its own representation, while V2DObjects are gathered into one shared symbol
 * that is inserted again on every add. Paint draws the map into any Graphics and GetImage renders
 * into a bitmap or thumbnail. If Init fails, psiImage stays null and Paint falls back to a blue
 * cross.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Measurement;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Tools;


namespace FenviVan.MelvaTix.DortaRo.V2D
{
	/// <summary>
	/// Class to render a 2D representation of objects into an image
	/// </summary>
	internal class View2DPsiImage
	{
		#region member

		/// <summary>
		/// Control whose position, size and colour the hidden form copies; it is also passed to the
		/// ViewMap.
		/// </summary>
		private Control hostingControl;
		/// <summary>
		/// Hidden form used as the IView; it is null when Init failed, which Paint checks.
		/// </summary>
		private ViewPsiImage psiImage;
		private Document doc;
		private BFoil view2D;
        private ViewMap2DPreview viewMap;
        private ViewMan2D viewMan;
		/// <summary>
		/// Symbol that collects every V2DObject added so far; null until the first V2DObject add.
		/// </summary>
		private BSymbol tempSymbol;

		/// <value>Return the foil for the View</value>
		public BFoil ViewFoil
		{
			get{return view2D;}
			set { view2D = value; }
		}

		/// <value>Return the ViewMap for the View</value>
        public ViewMap2DPreview ViewMap
		{
			get{return viewMap;}
            set { viewMap = value; }
		}

        public ViewMan2D ViewMan
        {
            get { return viewMan; }
            set { viewMan = value; }
        }

		#endregion

		#region publice member
		// Ctor

        Color backcolor = Color.White;

		/// <summary>
		/// Ctor for a ViewMap
		/// </summary>
        public View2DPsiImage(Control hostingControl)
            : this(hostingControl, new BBox3(new Vector3(-2.0, -2.0, 0.0), new Vector3(2.0, 2.0, 0.0)))
		{
			// The chained constructor uses a world box from (-2, -2) to (2, 2) at z = 0.
			this.hostingControl = hostingControl; 
			// Map must be created after the View creation
		}

        /// <summary>
        /// Ctor.
        /// </summary>
        public View2DPsiImage(Control hostingControl, BBox3 initialWorldSize)
		{
			this.hostingControl = hostingControl;  

            Init(initialWorldSize, new Rectangle(0, 0, 100, 50), hostingControl);	
		}

        /// <summary>
        /// Ctor.
        /// </summary>
        public View2DPsiImage(Control hostingControl, BBox3 initialWorldSize, Rectangle deviceSize)
		{
			this.hostingControl = hostingControl;
            Init(initialWorldSize, deviceSize, hostingControl);
		}

        /// <summary>
        /// Throws BaseArgumentNullException for null and does nothing without a ViewMan. An object
        /// already in ObjectV2DDictionary is skipped, so a duplicate add neither redraws nor zooms.
        /// Any failure while inserting or zooming is swallowed.
        /// </summary>
        public void Add(BaseObject baseObject, bool autoZoomAll)
        {
            if (baseObject == null)
            {
                throw new BaseArgumentNullException("baseObject");
            }

            if (viewMan != null)
            {
                try
                {
                    if (!viewMan.ObjectV2DDictionary.ContainsKey(baseObject))
                    {
                        viewMan.InsertRepresentation(baseObject);
                        if (autoZoomAll)
                        {
                            viewMap.ZoomAll();
                        }
                    }
                }
                catch
                {            
                }
            }
        }

		/// <summary>
        /// Add a list of V2DObjects into the View.
		/// </summary>
        public void Add(V2DObjectList v2dObjects, bool autoZoomAll)
		{
			if (v2dObjects == null)
			{
				throw new BaseArgumentNullException("v2dObjects");
			}

            if (viewMan != null)
            {
                try
                {
                    V2DObjectList objList = v2dObjects;

                    bool firstCall = false;

                    // The first add builds the symbol from the given list and inserts it. Later
                    // adds append to it, call PromoteOwner, remove the symbol's old representation
                    // and insert it again. Example: adding [A] and then [B] ends with one symbol
                    // holding A and B, represented once.
                    if (tempSymbol == null)
                    {
                        tempSymbol = new BSymbol(doc, objList, "Dummy.c1sym");
                        firstCall = true;
                    }
                    else
                    {
                        foreach (V2DObject v2dObject in objList)
                        {
                            this.tempSymbol.V2DObjects.Add(v2dObject);
                        }
                        this.tempSymbol.V2DObjects.PromoteOwner(this.tempSymbol);
                    }

                    // Remove the obsolte Symbol
                    if (!firstCall)
                    {
                        viewMan.RemoveBaseObject(tempSymbol, false);
                    }

                    viewMan.InsertRepresentation(tempSymbol);

                    if (autoZoomAll)
                    {
                        viewMap.ZoomAll();
                    }

                }
                catch
                {            
                }
            }
		}

        /// <summary>
        /// Add a V2DObject into the View.
        /// </summary>
        public void Add(V2DObject v2dObject, bool autoZoomAll)
        {
            if (v2dObject == null)
            {
                throw new BaseArgumentNullException("v2dObject");
            }

            if (viewMan != null)
            {
                try
                {

                    // The object is wrapped in a one-element list and then handled like the list
                    // overload.
                    V2DObjectList objList = new V2DObjectList();
                    objList.Add(v2dObject); 

                    bool firstCall = false;
                    if (tempSymbol == null)
                    {
                        tempSymbol = new BSymbol(doc, objList, "Dummy.c1sym");
                        firstCall = true;
                    }
                    else
                    {
                        foreach (V2DObject dObject in objList)
                        {
                            this.tempSymbol.V2DObjects.Add(dObject);
                        }
                        this.tempSymbol.V2DObjects.PromoteOwner(this.tempSymbol);
                    }

                    // Remove the obsolte Symbol
                    if (!firstCall)
                    {
                        viewMan.RemoveBaseObject(tempSymbol, false);
                    }

                    viewMan.InsertRepresentation(tempSymbol);

                    if (autoZoomAll)
                    {
                        viewMap.ZoomAll();
                    }

                }
                catch
                {
                }
            }
        }

		/// <summary>
		/// Clear the current 123d View and remove all objects
		/// </summary>
		public void ClearView()
		{
			if (viewMan != null)
			{
				try
				{
					// Clears the representation dictionary and empties the symbol but keeps it, so
					// the next V2DObject add appends to the empty symbol and takes the
					// remove-and-insert path.
					viewMan.ObjectV2DDictionary.Clear();
					if (tempSymbol != null)
						tempSymbol.V2DObjects.Clear();
				}
				catch {}
			}
		}

		/// <summary>
		/// Neuladen der "View" in ein Memory Bitmap und als Image zurückgeben
		/// </summary>
		/// <returns></returns>
        public Image GetImage()
		{
			// The bitmap matches the hidden form's client area and is cleared to white before
			// painting; the caller owns the returned image.
			Image image = new Bitmap(viewMap.ViewForm.ClientRectangle.Width, viewMap.ViewForm.ClientRectangle.Height);

			using (Graphics g = Graphics.FromImage(image))
			{
				g.Clear(System.Drawing.Color.White);
				this.Paint(g);
				g.Flush();
			}
			return image;
		}

        /// <summary>
        /// Neuladen der "View" in ein Memory Bitmap und als Image zurückgeben
        /// </summary>
        /// <returns></returns>
        public Image GetImage(int width, int height)
        {
            // Renders at the form's full size and then scales to width by height, so width and
            // height affect only the thumbnail. The full-size bitmap is disposed in finally even
            // if painting throws, and the returned thumbnail belongs to the caller.
            Image image = new Bitmap(viewMap.ViewForm.ClientRectangle.Width, viewMap.ViewForm.ClientRectangle.Height);
            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    g.Clear(System.Drawing.Color.White);
                    this.Paint(g);
                    g.Flush();
                }

                // The abort callback always returns false, so thumbnail creation is never
                // cancelled.
                return image.GetThumbnailImage(width, height, PsiWallImageAbortedFunction, IntPtr.Zero);
            }
            finally
            {
                if (image != null)
                {
                    image.Dispose();
                }
            }
        }

		/// <summary>
		/// Zeichnen der View in die gegebene Graphics
		/// </summary>
		/// <param name="g"></param>
		public void Paint(Graphics g)
		{
			if (g == null)
				return;

			if (psiImage != null)
			{
                try
                {
                    // If DrawAll throws, its output is replaced by a white background with a red
                    // cross over the form's client rectangle.
                    viewMap.DrawAll(g, psiImage.ClientRectangle);
                }
                catch
                {
                    g.Clear(backcolor);
                    g.DrawLine(Pens.Red, 0, 0, this.ClientRectangle.Width, this.ClientRectangle.Height);
                    g.DrawLine(Pens.Red, 0, this.ClientRectangle.Height, this.ClientRectangle.Width, 0);
                }
            }
            else
            {
                // With no form, after a failed Init, a blue cross over the visible clip area marks
                // the missing view.
                g.DrawLine(Pens.Blue, 0, 0, g.VisibleClipBounds.Width, g.VisibleClipBounds.Height);
                g.DrawLine(Pens.Blue, 0, g.VisibleClipBounds.Height, g.VisibleClipBounds.Width, 0);
            }
		}

		#endregion
		#region private Member

		/// <summary>
		/// CyCore Initialisierung - lazy
		/// </summary>
        private void Init(BBox3 initialWorldSize, Rectangle deviceSize, Control hostingControl)
		{
			try
			{
				// Each step uses what the earlier ones built. The form gets the document, the foil
				// is created against both and registered with the document, and the ViewMan is
				// registered next. Only then is the ViewMap built and bound to the foil, and
				// psiImage.ViewMap is assigned last, after the map's world box is set.
				psiImage = new ViewPsiImage(hostingControl);
				doc = new Document();
				psiImage.Document = doc;
				view2D = new BView2D(psiImage, doc, "View2DPsiImage", new WorkingPlane("Dummy"), new BasePropertiesCollList());
				doc.AddFoil(view2D, true);

				// Create a ViewMan
                viewMan = new ViewManGraphics(doc, null);
				doc.AddViewMan(viewMan);

				// Create a ViewMap
                viewMap = new ViewMap2DPreview(psiImage, viewMan, this.hostingControl);
				viewMap.ViewFoil = view2D as BView;
				viewMap.ActiveFoil = view2D;
                // If the map's view is a Control it is hidden.
                Control v = viewMap.View as Control; 
                if (v != null)
                    v.Visible = false;

				psiImage.ActiveFoil = view2D;
                // Sets the initial world extent from the box's min and max corners.
                viewMap.InitViewMap(initialWorldSize.min, initialWorldSize.max);
				psiImage.ViewMap = viewMap;
			}
			catch
			{
				// On any failure the form is disposed and psiImage forced to null, which Paint
				// treats as the failed state; the other fields may already be set.
				if (psiImage != null)
				{
					try
					{
						DisposeView();
					}
					catch{}
					finally
					{
						psiImage = null;
					}
				}
			}
		}

		/// <summary>
		/// Destruktor for the View
		/// </summary>
		private void DisposeView()
		{
			psiImage.Dispose(); 
			psiImage = null;
		}

		private bool PsiWallImageAbortedFunction()
		{
			return false;
		}
				
		#endregion

		public bool HiddenLineRemoval
		{
			// Takes effect only when the ViewMan is a ViewManSection; otherwise the value is
			// dropped.
			set { if (viewMan is ViewManSection) ((ViewManSection)viewMan).HiddenLineRemoval = value; }
		}


		public Rectangle ClientRectangle
		{ 
			get { return psiImage.ClientRectangle; }
			// The getter returns the form's client rectangle, but the setter sets the form's outer
			// Size, which for a Form includes any border.
			set	{ psiImage.Size = new System.Drawing.Size(value.Width, value.Height); }
		}

		/// <summary>
		/// The hidden form; View2DPreviewCrtl resizes it when the control's size changes.
		/// </summary>
		public System.Windows.Forms.Form ViewForm { get { return psiImage; } }

		#region IView Member

		/// <summary>
		/// Create own Form, so we do not need device specific code anymore 
		/// </summary>
		private class ViewPsiImage : System.Windows.Forms.Form, IView
		{
			#region member

			Document doc;

			BFoil viewFoil;

            ViewMap2DPreview viewMap;

			string viewName = "View2DPsiImage";

			/// <summary>
			/// Created per instance, so each form reports its own view id.
			/// </summary>
			System.Guid id = System.Guid.NewGuid();

            Control hostingControl;

			/// <summary>
			/// Create own Form, so we do not need device specific code anymore 
			/// </summary>
			public ViewPsiImage(Control hostingControl)
			{
				// Without a host the form keeps WinForms defaults. With one it takes the host's
				// client location, client size and back colour, and stays hidden.
				if (hostingControl != null)
				{
                    this.hostingControl = hostingControl;
					this.Location = hostingControl.ClientRectangle.Location;
					this.ClientSize = hostingControl.ClientRectangle.Size;
					this.Visible = false;
					this.BackColor = hostingControl.BackColor;
				}
			}

			public System.Guid ViewGuid
			{
				get{return id;}
			}

			public bool IsGraphicView
			{
				get{return true;}
			}

			public Document Document
			{
				get{return doc;}
				set{doc = value;}
			}

			public BFoil ActiveFoil
			{
				get{return viewFoil;}
				set{viewFoil = value;}
			}

			public IViewMap ViewMap
			{
				get{return viewMap;}
                // Any IViewMap that is not a ViewMap2DPreview is stored as null.
                set { viewMap = value as ViewMap2DPreview; }
			}

			public string ViewName
			{
				get{return viewName;}
				set{viewName = value;}
			}

			/// <summary>
			/// No persisted form properties and no form timer are provided.
			/// </summary>
			public ICyPersistFormProps FormProps
			{
				get{return null;}
			}

			public Timer FormTimer
			{
				get{return null;}
			}

			public Torvolio.CyCore.ViewMapHookDelegate ViewMapHook
			{
				// Hooks are accepted and ignored.
				set
				{}
			}
			#endregion
		}

		#endregion
	}
}
