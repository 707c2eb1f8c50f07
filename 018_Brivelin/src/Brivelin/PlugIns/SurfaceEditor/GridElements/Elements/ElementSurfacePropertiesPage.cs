/*
 * Dialog page for editing an element surface's grid, field borders, material and previews.
 * Construction takes one of two paths: the preInitialize path reads only the page size and caption
 * from resources and defers sm to PostInitialize, and the other path calls sm at once. The grid
 * count and field size handlers share the updatingDialogData flag, so changes they make to other
 * controls do not start another update. The 3D preview object is built from surfaceProperties the
 * first time the 3D tab is clicked while the preview is empty.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Torvolio.CaltaRa.AMT.AMTClasses;
using Torvolio.CaltaRa.AMT.AMTProperties;
using Torvolio.CaltaRa.AMT.AMTCommandParameterObjects;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Surfaces;
using Torvolio.CyCore.VertexOperations;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Parameter;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Torvolio.Preview.SceneElements;
using Brivelin.PlugIns.SurfaceEditor.GridElements;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Grid;
using ITransform = Torvolio.CyMath.ITransform;
using ParameterObject = Torvolio.CyCore.ParameterObject;
using Transform3D = Torvolio.CyMath.Transform3D;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Elements
{
	public partial class ElementSurfacePropertiesPage : CyUserDialogPage
    {
        private AECMaterialList materialList = new AECMaterialList();
        private DefaultFrontViewObject frontViewObject = null;

        /// <summary>
        /// Both start at zero: the initializer covers only selectedRow, but an int field defaults
        /// to zero anyway.
        /// </summary>
        private int selectedColumn, selectedRow = 0;

        /// <summary>
        /// The chained constructor runs sm first, so handler B is attached after it, and pages
        /// built with preInitialize true never get this handler.
        /// </summary>
        public ElementSurfacePropertiesPage() : this(false)
        {
            frontViewForm.MouseDown += B;
        }

        private Poly3ExList boundaryPolygons;
        private ElementSurfaceProperties surfaceProperties;
        private ParentGridPart parentGridPart;
        private BaseGridArrayElementProperties gridArrayElementProperties;

        /// <summary>
        /// With preInitialize set, the "$this.Size" and "$this.Text" resources are read into
        /// preInitSize and preInitText, and sm waits until PostInitialize.
        /// </summary>
        public ElementSurfacePropertiesPage(bool preInitialize)
        {
            if(preInitialize)
            {
                preInitialized = true;

                System.Resources.ResourceManager resources =
                    new System.Resources.ResourceManager(typeof (ElementSurfacePropertiesPage));

                preInitSize = ((Size) (resources.GetObject("$this.Size")));
                preInitText = resources.GetString("$this.Text");
            }
            else
            {
                sm();
            }
        }

        /// <summary>
        /// components is released only on explicit disposal (disposing true), while base.Dispose
        /// runs in both cases.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if(disposing)
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            BaseGridArrayElementProperties aECProperties = null;
            // The loop keeps the first page node whose DataObject is a
            // BaseGridArrayElementProperties. If no node matches, aECProperties stays null and the
            // block below is skipped.
            foreach(CyPageNode page in sender.PageNodes)
            {
                aECProperties = page.DataObject as BaseGridArrayElementProperties;
                if(aECProperties != null)
                    break;
            }

            if(surfaceProperties != null && aECProperties != null)
            {
                BaseGridArrayElement element = aECProperties.Parent as BaseGridArrayElement;
                if(element != null)
                {
                    var grid = element.Parent as BaseGridElement;
                }
            }
            base.OnPageActivated(sender, psea);
		}

        /// <summary>
        /// This pairs with the preInitialize constructor, and base.PostInitialize runs before sm.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            sm();
        }

        /// <summary>
        /// Both count editors use this handler. The flag makes changes that sn makes to other
        /// editors return early instead of running sn again.
        /// </summary>
        private void OnGridCountChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                return;
            }

            updatingDialogData = true;

            sn(true);

            updatingDialogData = false;
        }

        private void OnFieldSizeChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                return;
            }
            updatingDialogData = true;

            // The argument is true for the width editor and false for the height editor.
            so(sender == numFieldWidth);

            updatingDialogData = false;
        }

        private void OnTab3DClick(object sender, EventArgs e)
        {
            // The object is built only while the preview is empty, so later clicks reuse it.
            if (brivelinPreview.CurrentObject == null)
                ShowPreviewObject();
        }

        private void ShowPreviewObject()
        {
            // surfaceProperties must already be set, or this dereference fails. The returned
            // object is added to the scene and made current before ShowAll fits the view.
            var curObj = surfaceProperties.yp();
            brivelinPreview.Scene.AddObject(curObj);
            brivelinPreview.CurrentObject = curObj;
            brivelinPreview.ShowAll();
        }
    }
}
