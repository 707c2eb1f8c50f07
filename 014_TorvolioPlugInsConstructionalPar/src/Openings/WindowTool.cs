/*
 * Places window objects into a wall while the user moves a cursor over it. One of the two
 * Initialize overloads prepares the window to place: one builds it from the application's base
 * window properties, sized from a scene file when given, and the other takes an existing window
 * and an optional sill text. Both pass it to Init, which makes it the cursoring object and wraps
 * its visualization in a WindowCursor. UpdateCursor and UpdateCursor3D redraw that cursor as the
 * position changes. TransferPoint inserts a clone into InsertionWall as one grouped undo step,
 * with view manager updates disabled.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;


namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    /// <summary>
    /// Ein Tool zum Einfügen von Fenstern/Turen in eine Wand (Sub-Objection von Wand).
    /// </summary>
    public class WindowTool:WallElementTool,IFileBasedTool,ISnapableTool
    {
        #region Member-Variablen

        /// <summary>
        /// Sill text stored by Initialize(window, text); when set, its text properties, text and
        /// AutoText are copied to every sill text created in TransferPoint, otherwise the BSillText
        /// defaults are read.
        /// </summary>
        private BSillText bck;
        #endregion

        #region Constructors
        /// <summary>
        /// Konstruktor von WindowTool
        /// </summary>
        /// <param name="doc">Das Dokument in das die Objekte eingefügt werden.</param>
        /// <param name="foil">Die Foil auf die das Werk erstellt wird.</param>
        public WindowTool (Document doc,BFoil foil):
            this(doc,foil,InsertionDirection.right)
        {		
        }

        /// <summary>
        /// Konstruktor des WindowTool
        /// </summary>
        /// <param name="doc">Das Dokument in das die Objekte eingefügt werden.</param>
        /// <param name="foil">Die Foil auf die das Objekt erstellt wird.</param>
        /// <param name="insertionDir">The insertion direction of the window.</param>
        public WindowTool (Document doc,BFoil foil, InsertionDirection insertionDir):
            base(doc,foil,ResourceHelper.GetString("strWindow"),null,ExclusiveMode.normal,1,insertionDir)
        {		
           
            // When exactly one object is selected and it is an IShowMeasureLinesProvider,
            // SelectObjects is called with null; any other selection is left as it is.
            if ((Document.SelectedObjects.Count == 1) &&(Document.SelectedObjects[0] is IShowMeasureLinesProvider) )
            {
                Document.SelectObjects(null, true);
            }
        }

        #endregion 

        #region Public Methods

        /// <summary>
        /// Initializes a new window object with the given file as reference.
        /// </summary>
        /// <param name="fileName">The file containing the graphic representation of the window.</param>
        public void Initialize(string fileName)
        {
            // Base properties list for BaseWindow at index 0; an empty list receives a default
            // BaseWindowProperties, so the window built below always gets at least one entry.
            CyCore.Collections.BasePropertiesCollList propList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(Torvolio.CaltaRa.Elements.BaseWindow),0);
            if (propList.Count == 0)
            {
                propList.Add(new BaseWindowProperties());
            }

            // A null or empty file name skips all file-based settings; the window is still created
            // from the properties list.
            if (fileName != null && fileName != string.Empty)
            {
                // If the list holds no BaseWindowProperties, the cast yields null and neither the
                // file name nor the size is set.
                BaseWindowProperties baseWindowProps = propList.GetTypedObject(typeof(BaseWindowProperties)) as BaseWindowProperties;
                if (baseWindowProps != null)
                {
                    baseWindowProps.ObjectFile = fileName;

                    // Ermitteln der Ausdehnung des VisuSceneNode
                    ISceneNode node = SceneManager.LoadSceneNode(fileName);
                    if (node != null)
                    {
                        Vector3 worldExtends = node.GetWorldExtends();

                        // Width comes from the x extent and height from the z extent, each rounded
                        // to 4 decimals: x 1.23456 and z 2.00004 give Width 1.2346 and Height 2.0.
                        // If either extent is near zero, both keep their previous values.
                        if (worldExtends !=null && !Util.NearZero(worldExtends.x) && !Util.NearZero(worldExtends.z))
                        {
                            baseWindowProps.Width = Util.Round(worldExtends.x, 4);
                            baseWindowProps.Height = Util.Round(worldExtends.z, 4);
                        }
                    }
                }
            }

            // The window is created at the zero vector; its real position is only set on the clone
            // in TransferPoint.
            BaseWindow window = new BaseWindow(document,null,null,Vector3.zeroVector,propList,true);
            this.Init(window);
        }

        private void Init(BaseWindow window)		
        {
            // The window becomes the cursoring object before the toggle offsets are updated and
            // before its visualization is taken for the cursor.
            this.cursoringObject = window;		

            UpdateToggleOffsets();

            WindowCursor windowCursor = new WindowCursor(this);
            windowCursor.Cursor3D = window.GetVisualizationObject();
            
            // The arrow is attached as a child of the 3D cursor so it is drawn with the window;
            // with no arrow the window is shown alone.
            if (this.arrowObject != null)
            {
                windowCursor.Cursor3D.AddChild(this.arrowObject);
            }

            cursor = windowCursor;
        }
        
        /// <summary>
        /// Returns or sets the width of the window
        /// </summary>
        public override double ElementWidth
        {
            get
            {
                // Reads and writes the cursoring window's width; if no BaseWindow is being
                // cursored, the getter falls back to the base value and the setter drops the
                // value.
                BaseWindow win = this.cursoringObject as BaseWindow;
                if (win != null)
                {
                    return win.Width;
                }

                return base.ElementWidth;
            }
            set
            {
                BaseWindow win = this.cursoringObject as BaseWindow;
                if (win != null)
                {
                    win.Width = value;
                }
            }
        }
        
        /// <summary>
		/// Get the insertion level in local z coordinates
		/// </summary>
		/// <returns>The insertion level</returns>
		public override double GetInsertionLevel()
		{
			BaseWindow window = this.cursoringObject as BaseWindow;
			if (window != null)
			{
				// The result is the window's vertical middle: plane z 0, Level 0.9 and Height 1.2
				// give 0 + 0.9 + 0.6 = 1.5.
				return this.foil.WorkingPlane.PlanePoint.z + window.Level + 0.5 * window.Height;
			}

			return base.GetInsertionLevel ();
		}

        #endregion Public Methods

        #region Protected Methods

        /// <summary>
        /// Update the cursor using the recently inserted wall.
        /// </summary>
        protected override void UpdateCursor()
        {
            // Without a WindowCursor nothing is updated.
            WindowCursor wCursor = cursor as WindowCursor;

            if (wCursor == null)
            {
                return;
            }

            // Three cases follow: a valid position on a wall draws the outline, a wall with an
            // invalid position shows the "no" cursor, and no wall clears the lines but keeps the
            // default pointer.
            if (InsertionWall != null && this.ValidPosition)
            {
                BaseWindow cursoredWindow = cursoringObject as BaseWindow;
                if (cursoredWindow == null)
                {
                    return;
                }

                FormCursor = System.Windows.Forms.Cursors.Default;

                // By default the cursor lines will be the representation of the cursoring window
                Poly3ExList polys = cursoredWindow.GetOpeningPolys();

                // Append the arrow polys.
                if (arrowEdges != null && polys != null)
                {
                    // A copy of the arrow edges is appended, so the rotations below act on the
                    // result of Copy and not on arrowEdges itself; if the opening polys are null,
                    // no arrow is added.
                    polys.AddRange(arrowEdges.Copy());
                }

                if (polys != null)
                {
                    // The polys are rotated about the X axis first and about Z second; the two
                    // rotations do not commute, so swapping them would tilt the outline wrongly.
                    polys.Rotate(Vector3.zeroVector, Vector3.unitX, cursoredWindow.RefNormalRotationXY);
                    polys.Rotate(Vector3.zeroVector, Vector3.unitZ, cursoredWindow.RefNormalRotationZ);
                }

                wCursor.TypeOfCursor = CursorStandard.CursorType.normal;
                // Old lines are cleared before the new polys are added, so the cursor never shows
                // the previous position.
                wCursor.Lines3DClear();

                if (polys != null)
                {
                    wCursor.Lines3DAddPolys(polys);
                }
            }
            else if (InsertionWall != null)
            {
                wCursor.Lines3DClear();

                wCursor.TypeOfCursor = CursorStandard.CursorType.no;
                this.FormCursor = System.Windows.Forms.Cursors.No;
            }
            else
            {
                wCursor.Lines3DClear();

                wCursor.TypeOfCursor = CursorStandard.CursorType.no;
                FormCursor = System.Windows.Forms.Cursors.Default;
            }
            
        }

        /// <summary>
        /// Update the 3d visualization object
        /// </summary>
        protected override void UpdateCursor3D()
        {
            // Each time the 3D object is replaced by a fresh visualization of the cursoring
            // object, the arrow is attached again.
            cursor.Cursor3D = this.cursoringObject.GetVisualizationObject();
            
            // Append the arrow polys.        
            if (this.arrowObject != null)
            {
                cursor.Cursor3D.AddChild(this.arrowObject);
            }
        }

        /// <summary>
        /// Transfers the given point into the object.
        /// </summary>
        /// <param name="point"> The new position (global coordinats).</param>
        /// <returns>Result.ok, or Result.invalidState if the window could not be copied.</returns>
        protected override Result TransferPoint(Vector3 point)
        {
            // The base transfer runs first; without a wall or at an invalid position the method
            // returns ok and inserts nothing.
            base.TransferPoint (point);

            if ((InsertionWall == null) || (!this.ValidPosition))
            {
                return Result.ok;
            }

            // A clone is inserted, so the cursoring object stays free for the next placement; a
            // failed clone returns invalidState before the document is touched.
            BaseWindow win = this.cursoringObject.Clone() as BaseWindow;
            
            if (win == null)
            {
               return Result.invalidState;
            }

            // b records whether the view managers were disabled here, and only then does the
            // finally block enable them again, even after an exception.
            bool b = document.DisableAllViewMans(ViewManEnableToggleFlags.updateMask);

            try
            {
                // The grouping entry makes the window insert, the wall child link and the texts
                // undo as one step.
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.grouping,undoText);

                // zwischenzeitlich Parent auf null setzen
                // (wegen Transformation sonst Verschiebung der gesamten Wand)
                win.SetInsertionParent(null);
                
                // The wall leaves the view managers here and is reinserted once the window is its
                // child, so its view is rebuilt with the opening.
                document.ViewManRemove(this.InsertionWall,false);
                // The transform is reset and rotated about Z before the move, so the rotation acts
                // about the origin and the window then lands at currentPoint plus ToggleOffset.
                win.Transformation.Reset();

                win.Transformation.RotateZ(win.RefNormalRotationZ);
                win.Transformation.Move(currentPoint + this.ToggleOffset);

                win.ValidateMeasureText(false);

                // With a stored sill text its properties are copied; otherwise new BSillText
                // properties are filled from the dialog defaults.
                bool bCreateTextBlock = bck != null; 
                TextProperties textProps = bCreateTextBlock
                    ? new TextProperties(bck.TextProps) 
                    : new TextProperties(typeof(BSillText), 0);
                
                if (!bCreateTextBlock)
                {
                    textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));
                }

                WindowRepresentationProperties winRepProps = win.WindowRepresentationProps;
                BSillText blockText = null;
                // A sill text is built only when the representation properties exist and
                // ShowSillText is set; text and AutoText come from the stored text when there is
                // one.
                if (winRepProps != null && winRepProps.ShowSillText) 
                {
                    blockText = new BSillText(document, win, this.currentViewMap.View, textProps);
                    if (bCreateTextBlock) 
                    {
                        blockText.TextProps.Text = bck.TextProps.Text;
                        blockText.ChildTextProps.AutoText = bck.ChildTextProps.AutoText;
                    }
                }

                // The window is inserted undoably on the tool's foil and then linked as a child of
                // the wall without an immediate refresh.
                document.Insert(win,this.foil, Document.UndoMode.undoable);
                InsertionWall.AddChildElement(win, false);

                if (blockText != null)
                {
                    // The sill text is taken out of the view managers, rebuilt and reinserted, so
                    // it shows the text for the window just placed.
                    document.ViewManRemove(blockText,false);

                    blockText.RebuildText();

                    document.ViewManInsert(blockText,false);
                }

                // Entries 0 and 1 of the opening measure texts are refreshed by removing and
                // reinserting them.
                BOpeningMeasureText[] measureTexts = win.FindOpeningMeasureText();
                if (measureTexts != null)
                {
                    document.ViewManRemove(measureTexts[0], false);
                    document.ViewManInsert(measureTexts[0],false);
                    
                    document.ViewManRemove(measureTexts[1],false);
                    document.ViewManInsert(measureTexts[1],false);
                }

                document.ViewManInsert(InsertionWall,false);
                
                // Muss vorhanden sein, damit SillText korrekt platziert wird.
                document.ViewManRemove(win, false);
                document.ViewManInsert(win,false);

                document.DocUndoManager.CloseEntry();
            }
            finally
            {
                if (b)
                { 
                    document.EnableAllViewMans(true);
                }
            }
            
            return Result.ok;
        }

        #endregion

        #region ISnapableTool Members

        /// <summary>
        /// Gets the <see cref="ISnapable"/> that represents the snap points.
        /// </summary>
        public ISnapable SnapSource
        {
            get
            {
                // Snap points come from the cursoring object; null when it is not an ISnapable.
                return cursoringObject as ISnapable;
            }
        }

        /// <summary>
        /// Not implemented.
        /// </summary>
        public Vector3 RestrictedDir 
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the snap options of the tool.
        /// </summary>
        public ToolSnapOptions SnapSnapOptions
        {
            get
            {
                // No tool snap options are offered.
                return ToolSnapOptions.none;
            }
        }
        #endregion


        #region Public Methods
        public void Initialize(BaseWindow window, BSillText text)
        {
            // A null text leaves any earlier stored sill text in place.
            if (text != null) 
            {
                bck = text;
            }

            // The window is tied to this tool's document before Init makes it the cursoring
            // object.
            window.Document = document;
            Init(window);
        }

        #endregion
    }
}
