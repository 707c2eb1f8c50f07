/*
 * Menu-click handlers for the PsiTherm3D plug-in. Each handler builds an interactive 3D tool for
 * the document behind the clicked view and pushes that tool onto the document's tool stack.
 * Drawing tools (super bars, super slabs, roofs, boundary and U-value areas) get the view's
 * document, active foil and a localized caption, and have v_OnAddGuides attached to OnAddGuides
 * before they are pushed. Trim, cut and difference handlers push two tools in a fixed order: the
 * editing tool first, then a selection tool that receives the editing tool and sits above it.
 * Move, rotate and copy handlers work on the application's active document and call InitToolStack
 * after the push. Most handlers catch any exception and log its stack trace instead of rethrowing
 * it.
 */
using System;
using System.Diagnostics;
using System.Text;
using System.Xml.Serialization;

using Brivelin.CyCore;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.Tools;
using Brivelin.CyGUI;
using Brivelin.PrilaZo;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Tools;

using Cygnus.SelvarenPro.PsiTherm;

namespace Brivelin.PlugIns.PsiTherm3D
{
    // Plug-In Class of PsiTherm3D
    public partial class PsiTherm3D : CyPlugIn.IPlugIn, ILicenseComponent, ILicenseComponentDialog
    {

#region tools
        #region Elements

    #region Dach
        #region SuperBar

        /// <summary>
        /// Starts the super bar tool that works in a plane from two points. Before the tool is
        /// built, the handler makes sure there are bar base properties to give it.
        /// </summary>
        private void toolMenuItem_SuperBarPlane2P_Click( IView v, Guid classId )
        {
            // An exception from the lookup, the construction or the push is logged and swallowed.
            // The menu click then simply has no effect beyond whatever was already pushed.
            try
            {

                // Looks up the stored base properties for SuperBarElement with index 0 and the
                // requested property type. The "as" cast turns both "nothing found" and "found an
                // object of another type" into null, so either case takes the branch below.
                DortaRo.Elements.BarElements.BarBaseProperties bbp = 
                    Application.BaseProps.FindBaseProperties( typeof(Elements3D.Superelements.SuperBarElement), 0, typeof(DortaRo.Elements.BarElements.BarBaseProperties) ) as DortaRo.Elements.BarElements.BarBaseProperties;

                // The fallback instance is built with the same element type and index as the
                // lookup, so the tool always receives non-null bar properties.
                if ( bbp == null ) 
                {
                    //Wenn kein Standardstab vorhanden ist: anlegen
                    bbp = new DortaRo.Elements.BarElements.BarBaseProperties( typeof(Elements3D.Superelements.SuperBarElement), 0, true );
                }

                // Passes null and NonExclusive as the same fixed extra arguments the multi-variant
                // trim and cut tools use. The resolved base properties go in as the last argument.
                SuperBarToolPlane2P superBarTool = new SuperBarToolPlane2P( v.Document, v.ActiveFoil, Resources.GetString((int)LT.SuperbalkenHinzufuegen), null, Tool.ExclusiveMode.NonExclusive, bbp );


                // The guide handler is attached before the push. Guide requests from the tool are
                // therefore already routed to this plug-in when the tool becomes active on the
                // stack.
                superBarTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                // Each click creates a fresh tool instance with its own event subscription.
                // Repeated clicks push separate tools rather than reusing one.
                v.Document.ToolStack.Push( superBarTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        private void toolMenuItem_SuperBarPlane3P_Click( IView v, Guid classId )
        {
        }

        private void toolMenuItem_SuperBarFree_Click( IView v, Guid classId )
        {
        }
        #endregion //SuperBar

        #region SuperSlab rectangular

        /// <summary>
        /// Starts the rectangular super slab tool in free 3D placement. It differs from the
        /// on-plane variant below only in the tool class and the caption resource.
        /// </summary>
        private void toolMenuItem_SuperSlabRect_Click( IView v, Guid classId )
        {
            try
            {
                // Only the document, the active foil and a localized caption are passed. Unlike
                // the super bar tool, no base properties are resolved first.
                SuperSlabToolRect superSlabTool = new SuperSlabToolRect( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SuperpanelHinzufuegen ) );


                superSlabTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( superSlabTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// On-plane counterpart of the rectangular super slab handler. It uses a separate caption
        /// resource for adding a super panel on a surface.
        /// </summary>
        private void toolMenuItem_SuperSlabRect_On_Plane( IView v, Guid classId )
        {
            try
            {
                // The tool is bound to the active foil of the clicked view at creation time.
                // Switching foils afterwards does not move an already running tool.
                SuperSlabToolRectOnPlane superSlabTool = new SuperSlabToolRectOnPlane( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SuperpanelHinzufuegenAufFlaeche ) );


                superSlabTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( superSlabTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        #endregion //SuperSlab rectangular

        /// <summary>
        /// Polygonal super slab tool. It shares the caption resource of the rectangular variant, so
        /// the status text alone does not tell the two apart.
        /// </summary>
        private void toolMenuItem_SuperSlabPoly_Click( IView v, Guid classId )
        {
            try
            {
                SuperSlabToolPoly superSlabTool = new SuperSlabToolPoly( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SuperpanelHinzufuegen ) );


                superSlabTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( superSlabTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// Polygonal super slab tool placed on an existing plane. It mirrors the rectangular
        /// on-plane handler with the polygon tool class.
        /// </summary>
        private void toolMenuItem_SuperSlabPoly_On_Plane( IView v, Guid classId )
        {
            try
            {
                SuperSlabToolPolyOnPlane superSlabTool = new SuperSlabToolPolyOnPlane( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SuperpanelHinzufuegenAufFlaeche ) );


                superSlabTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( superSlabTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }


        #region Rafters

        /// <summary>
        /// Rafter roof handlers. The single, hip and valley variants follow the same construct,
        /// subscribe and push sequence and differ only in tool class and caption.
        /// </summary>
        private void toolMenuItem_RoofToolSingle_Click( IView v, Guid classId )
        {
            try
            {
                // Creates the single roof tool with the caption resource for a gable roof.
                RoofToolSingle roofTool = new RoofToolSingle( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SatteldachErstellen ) );


                roofTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( roofTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// Hip rafter roof tool. Only the class and the caption differ from the single roof
        /// handler.
        /// </summary>
        private void toolMenuItem_RoofToolHip_Click( IView v, Guid classId )
        {
            try
            {
                // The caption resource for a hipped roof is passed as the tool's status caption.
                RoofToolHipRafter roofTool = new RoofToolHipRafter( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.WalmdachErstellen ) );


                roofTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( roofTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// Valley rafter roof tool, built and pushed the same way as the other roof tools.
        /// </summary>
        private void toolMenuItem_RoofToolValley_Click( IView v, Guid classId )
        {
            try
            {
                // Uses the caption resource for a valley rafter roof.
                RoofToolValleyRafter roofTool = new RoofToolValleyRafter( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.KehltalsparrendachErstellen ) );


                roofTool.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );


                v.Document.ToolStack.Push( roofTool, true );
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }
        #endregion //Raftendach

    #endregion

    #region Boundary

        /// <summary>
        /// Boundary area handlers come in a grid: rectangular or polygonal outline, times the
        /// inside, outside or free boundary types. All six share one caption resource, so only the
        /// tool class and the BoundaryType argument distinguish them.
        /// </summary>
        private void toolMenuItem_BoundaryArea_On_Plane_Inside_Click( IView v, Guid classId )
        {
            try
            {
                // BoundaryType.inside is handed to the tool at construction. The boundary side is
                // fixed for the lifetime of this tool instance.
                BoundaryAreaToolRectOnPlane area = new BoundaryAreaToolRectOnPlane( v.Document, v.ActiveFoil, BoundaryType.inside, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                // Same guide subscription as the drawing tools, attached before the push.
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal counterpart of the inside rectangular boundary area handler.
        /// </summary>
        private void toolMenuItem_BoundaryAreaPoly_On_Plane_Inside_Click( IView v, Guid classId )
        {
            try
            {
                // The polygon tool receives the same inside boundary type and caption as its
                // rectangular sibling.
                BoundaryAreaToolPolyOnPlane area = new BoundaryAreaToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.inside, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }


        /// <summary>
        /// Outside variant of the rectangular boundary area. Only the BoundaryType argument
        /// changes.
        /// </summary>
        private void toolMenuItem_BoundaryArea_On_Plane_Outside_Click( IView v, Guid classId )
        {
            try
            {
                // BoundaryType.outside selects the outside case for this tool instance.
                BoundaryAreaToolRectOnPlane area = new BoundaryAreaToolRectOnPlane( v.Document, v.ActiveFoil, BoundaryType.outside, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal boundary area with the outside boundary type.
        /// </summary>
        private void toolMenuItem_BoundaryAreaPoly_On_Plane_Outside_Click( IView v, Guid classId )
        {
            try
            {
                // Same arguments as the inside polygon handler except BoundaryType.outside.
                BoundaryAreaToolPolyOnPlane area = new BoundaryAreaToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.outside, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }


        /// <summary>
        /// Free variant of the rectangular boundary area, the third BoundaryType value used in this
        /// grid.
        /// </summary>
        private void toolMenuItem_BoundaryArea_On_Plane_Free_Click( IView v, Guid classId )
        {
            try
            {
                // BoundaryType.free is passed in place of inside or outside.
                BoundaryAreaToolRectOnPlane area = new BoundaryAreaToolRectOnPlane( v.Document, v.ActiveFoil, BoundaryType.free, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal boundary area with the free boundary type.
        /// </summary>
        private void toolMenuItem_BoundaryAreaPoly_On_Plane_Free_Click( IView v, Guid classId )
        {
            try
            {
                // Completes the six combinations of outline shape and boundary type for boundary
                // areas.
                BoundaryAreaToolPolyOnPlane area = new BoundaryAreaToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.free, Resources.GetString( (int)LT.BefundflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }



        /// <summary>
        /// Boundary slab handlers repeat the boundary area grid with slab tool classes. All six use
        /// a second caption resource of their own.
        /// </summary>
        private void toolMenuItem_BoundarySlabRect_On_Plane_Inside_Click( IView v, Guid classId )
        {
            try
            {
                // Rectangular boundary slab with BoundaryType.inside. The local is named area
                // although it holds a slab tool.
                BoundarySlabToolRectOnPlane area = new BoundarySlabToolRectOnPlane( v.Document, v.ActiveFoil, BoundaryType.inside, Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal boundary slab, inside boundary type.
        /// </summary>
        private void toolMenuItem_BoundarySlabPoly_On_Plane_Inside_Click( IView v, Guid classId )
        {
            try
            {
                // The caption argument wraps onto the next line but is the same slab caption
                // resource as in the other slab handlers.
                BoundarySlabToolPolyOnPlane area = new BoundarySlabToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.inside, 
                    Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }


        /// <summary>
        /// Rectangular boundary slab, outside boundary type.
        /// </summary>
        private void toolMenuItem_BoundarySlabRect_On_Plane_Outside_Click( IView v, Guid classId )
        {
            try
            {
                // Only BoundaryType.outside differs from the inside rectangular slab call.
                BoundarySlabToolRectOnPlane area = new BoundarySlabToolRectOnPlane( v.Document, v.ActiveFoil, 
                    BoundaryType.outside, Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal boundary slab, outside boundary type.
        /// </summary>
        private void toolMenuItem_BoundarySlabPoly_On_Plane_Outside_Click( IView v, Guid classId )
        {
            try
            {
                // Same constructor shape as the inside polygonal slab, with BoundaryType.outside.
                BoundarySlabToolPolyOnPlane area = new BoundarySlabToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.outside,
                    Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }


        /// <summary>
        /// Rectangular boundary slab, free boundary type.
        /// </summary>
        private void toolMenuItem_BoundarySlabRect_On_Plane_Free_Click( IView v, Guid classId )
        {
            try
            {
                // BoundaryType.free completes the rectangular slab variants.
                BoundarySlabToolRectOnPlane area = new BoundarySlabToolRectOnPlane( v.Document, v.ActiveFoil, BoundaryType.free, Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal boundary slab, free boundary type. This is the last of the six slab
        /// combinations.
        /// </summary>
        private void toolMenuItem_BoundarySlabPoly_On_Plane_Free_Click( IView v, Guid classId )
        {
            try
            {
                // Passes the free boundary type with the shared slab caption.
                BoundarySlabToolPolyOnPlane area = new BoundarySlabToolPolyOnPlane( v.Document, v.ActiveFoil, BoundaryType.free,
                    Resources.GetString( (int)LT.BefundflaecheflaeleuhHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }


        /// <summary>
        /// U-value calculation area on a plane, rectangular outline. These tools take no
        /// BoundaryType argument, unlike the boundary area and slab tools.
        /// </summary>
        private void toolMenuItem_UValueArea_On_Plane_Click( IView v, Guid classId )
        {
            try
            {
                // Uses the caption resource for adding a calculation area.
                UValueAreaToolRectOnPlane area = new UValueAreaToolRectOnPlane( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.BerechnungsflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        /// <summary>
        /// Polygonal U-value calculation area on a plane.
        /// </summary>
        private void toolMenuItem_UValueAreaPoly_On_Plane_Click( IView v, Guid classId )
        {
            try
            {
                // Same caption and arguments as the rectangular U-value handler, with the polygon
                // tool class.
                UValueAreaToolPolyOnPlane area = new UValueAreaToolPolyOnPlane( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.BerechnungsflaecheHinzufuegen ) );
                area.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

                v.Document.ToolStack.Push( area, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }
    #endregion



        #region BarElements

        #region "Trim Plate"

        /// <summary>
        /// Trims bars against a single chosen cutting element. Two tools are pushed so the user
        /// first selects the cutter and then the trim tool does its work.
        /// </summary>
        private void toolMenuItem_EleToolTrimByPlateOne_Click( IView v, Guid classId )
        {
            try
            {
                // The same status text is given to both tools below, so the prompt stays the same
                // while control passes from the selection tool to the trim tool.
                string statusText = Resources.GetString( (int)LT.ErsteAuswahlEbene );
                DortaRo.Elements.Edit.BarToolTrim trimTool = new DortaRo.Elements.Edit.BarToolTrim( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.BalkenVerlaengern ) );
                trimTool.statusText = statusText;
                // The trim tool must already exist before the selection tool is built, because the
                // selection tool receives it as its target.
                v.Document.ToolStack.Push( trimTool, true );

                // 1. Ein Schnittelement wählen
                DortaRo.Elements.BarTools.BarToolSelect toolSelectTrimmer =
                    new DortaRo.Elements.BarTools.BarToolSelect( v.Document, v.ActiveFoil, (Tool)trimTool, Resources.GetString( (int)LT.BalkenVerlaengern ) );
                // The selector's caption is the trim tool's caption, not the status text; the
                // status text is assigned here separately.
                toolSelectTrimmer.statusText = statusText;

                // Pushed after the trim tool, so the selector sits above it on the stack and
                // receives input first.
                v.Document.ToolStack.Push( toolSelectTrimmer, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// Multi variant of the plate trim. It differs from the single variant only in the extra
        /// trim tool constructor arguments null, NonExclusive and 2.
        /// </summary>
        private void toolMenuItem_EleToolTrimByPlateMulti_Click( IView v, Guid classId )
        {
            try
            {
                string statusText = Resources.GetString( (int)LT.ErsteAuswahlEbene );
                // Extra arguments, in order: null, NonExclusive, and the integer 2.
                DortaRo.Elements.Edit.BarToolTrim trimTool = new DortaRo.Elements.Edit.BarToolTrim( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.BalkenVerlaengern ),
                                                                                                      null, Tool.ExclusiveMode.NonExclusive, 2 );
                trimTool.statusText = statusText;
                v.Document.ToolStack.Push( trimTool, true );

                // 1. Ein Schnittelement wählen
                DortaRo.Elements.BarTools.BarToolSelect toolSelectTrimmer =
                    new DortaRo.Elements.BarTools.BarToolSelect( v.Document, v.ActiveFoil, (Tool)trimTool, Resources.GetString( (int)LT.BalkenVerlaengern ) );
                // Same status text as the trim tool, as in the single-cutter handler.
                toolSelectTrimmer.statusText = statusText;

                // Same push order as the single variant: editing tool below, selector on top.
                v.Document.ToolStack.Push( toolSelectTrimmer, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        #endregion

        /// <summary>
        /// Cuts elements by a plate. The structure matches the bar trim handler, but it uses the
        /// general element cut tool and the general element selector instead of the bar-specific
        /// ones.
        /// </summary>
        private void toolMenuItem_EleToolCutByPlateOne_Click( IView v, Guid classId )
        {
            try
            {
                // Reuses the first-plane prompt resource that the trim handlers also use.
                string statusText = Resources.GetString( (int)LT.ErsteAuswahlEbene );
                // Although named trimTool, this holds an ElementToolCut whose caption comes from
                // the cut-import resource.
                DortaRo.Elements.Edit.ElementToolCut trimTool = new DortaRo.Elements.Edit.ElementToolCut( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SchnitteImportieren ) );
                trimTool.statusText = statusText;
                v.Document.ToolStack.Push( trimTool, true );

                // 1. Ein Schnittelement wählen
                DortaRo.Common.Tools.TorvolioToolSelectElements toolSelectTrimmer =
                    new DortaRo.Common.Tools.TorvolioToolSelectElements( v.Document, v.ActiveFoil, (Tool)trimTool, Resources.GetString( (int)LT.SchnitteImportieren ) );
                // The selector is given the cut tool as its target and the same prompt text.
                toolSelectTrimmer.statusText = statusText;

                // The selector goes on top of the cut tool, which was pushed just before.
                v.Document.ToolStack.Push( toolSelectTrimmer, true );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// Multi variant of the element cut, with the extra arguments null, NonExclusive and 2. It
        /// has no try block, so an exception from construction or a push reaches the caller instead
        /// of being logged here.
        /// </summary>
        private void toolMenuItem_EleToolCutByPlateMulti_Click( IView v, Guid classId )
        {
            string statusText = Resources.GetString( (int)LT.ErsteAuswahlEbene );
            DortaRo.Elements.Edit.ElementToolCut trimTool = new DortaRo.Elements.Edit.ElementToolCut( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.SchnitteImportieren ), null,
                                                                                                        Tool.ExclusiveMode.NonExclusive, 2 );
            trimTool.statusText = statusText;
            // If this push succeeds but the selector's construction fails, the cut tool stays on
            // the stack without a selector above it.
            v.Document.ToolStack.Push( trimTool, true );

            // 1. Ein Schnittelement wählen
            DortaRo.Common.Tools.TorvolioToolSelectElements toolSelectTrimmer =
                new DortaRo.Common.Tools.TorvolioToolSelectElements( v.Document, v.ActiveFoil, (Tool)trimTool, Resources.GetString( (int)LT.SchnitteImportieren ) );
            toolSelectTrimmer.statusText = statusText;

            v.Document.ToolStack.Push( toolSelectTrimmer, true );
        }

        /// <summary>
        /// Difference of solids. A help message is shown before anything is pushed, and its result
        /// decides whether the tool starts at all.
        /// </summary>
        private void toolMenuItem_EleToolDiffSolids( IView v, Guid classId )
        {
            string statusText = Resources.GetString( (int)LT.ErsteAuswahlEbene );
            // The tool is constructed and given its status text before the help check. When the
            // check fails, this instance is discarded without ever being pushed.
            DortaRo.Elements.Edit.EleToolDiffSolids trimTool = new DortaRo.Elements.Edit.EleToolDiffSolids( v.Document, v.ActiveFoil, Resources.GetString( (int)LT.TeilflaeecheDifferenz ) );
            trimTool.statusText = statusText;


            // The argument 1 is passed unchanged to ShowHelpMessge. A false result leaves the tool
            // stack untouched.
            if (!DortaRo.Elements.Edit.EleToolDiffSolids.ShowHelpMessge( 1 )) return;

            // Only reached when the help message returned true. The same
            // editing-tool-then-selector order follows as in the cut handlers.
            v.Document.ToolStack.Push( trimTool, true );

            // 1. Ein Schnittelement wählen
            DortaRo.Common.Tools.TorvolioToolSelectElements toolSelectTrimmer =
                new DortaRo.Common.Tools.TorvolioToolSelectElements( v.Document, v.ActiveFoil, (Tool)trimTool, Resources.GetString( (int)LT.TeilflaeecheDifferenz ) );
            toolSelectTrimmer.statusText = statusText;

            // The selector, targeted at the difference tool, becomes the top of the stack.
            v.Document.ToolStack.Push( toolSelectTrimmer, true );

        }

        #endregion


        #region ManipulateElements

        #region Move

        /// <summary>
        /// Move by XYZ offset. Like the other move, rotate and copy handlers, it is built on the
        /// application's active document and foil rather than on the document and foil of the view
        /// argument.
        /// </summary>
        private void toolMenuItem_Tool3DMoveXYZ_Click( IView v, Guid classId )
        {
            DortaRo.Elements.MoveAndCopy.Tool3DMoveXYZ toolXYZ = new DortaRo.Elements.MoveAndCopy.Tool3DMoveXYZ(
        Application.ActiveDocument, Application.ActiveFoil, Resources.GetString( (int)LT.Versetzen_XYZ ) );

            // The guide handler is subscribed before the push, as with the drawing tools.
            toolXYZ.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

            Application.ActiveDocument.ToolStack.Push( toolXYZ, true );
            // InitToolStack runs only after the tool is on the active document's stack, with the
            // source point prompt as its text.
            toolXYZ.InitToolStack( Resources.GetString( (int)LT.BitteQuellpunktWaehlen ) );
        }

        /// <summary>
        /// Move within a plane, set up the same way as the XYZ move but with its own tool class and
        /// prompts.
        /// </summary>
        private void toolMenuItem_Tool3DMoveInPlane_Click( IView v, Guid classId )
        {
            DortaRo.Elements.MoveAndCopy.Tool3DMoveInPlane tool3DMoveInPlane = new DortaRo.Elements.MoveAndCopy.Tool3DMoveInPlane(
Application.ActiveDocument, Application.ActiveFoil, Resources.GetString( (int)LT.VersetzenInEbene ) );

            // Guide subscription precedes the push.
            tool3DMoveInPlane.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

            Application.ActiveDocument.ToolStack.Push( tool3DMoveInPlane, true );
            // Uses a different source point prompt resource from the XYZ move, passed to
            // InitToolStack after the push.
            tool3DMoveInPlane.InitToolStack( Resources.GetString( (int)LT.BitteQuellpunktGeben ) );
        }

        #endregion

        #region Rotate


        /// <summary>
        /// Rotation within a plane. The sequence is construct, subscribe guides, push onto the
        /// active document's stack, then InitToolStack.
        /// </summary>
        private void toolMenuItem_ToolRotatePlane_Click( IView v, Guid classId )
        {
            DortaRo.Elements.MoveAndCopy.Tool3DRotatePlane tool3DRotatePlane = new DortaRo.Elements.MoveAndCopy.Tool3DRotatePlane(
        Application.ActiveDocument, Application.ActiveFoil, Resources.GetString( (int)LT.RotierenInEbene ) );

            // Subscribed before the push so guide requests are handled once the tool is active.
            tool3DRotatePlane.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

            Application.ActiveDocument.ToolStack.Push( tool3DRotatePlane, true );
            // The rotate tool is initialised with an insertion point prompt rather than a source
            // point prompt.
            tool3DRotatePlane.InitToolStack( Resources.GetString( (int)LT.BitteEinfuegestelleAngeben ) );

        }

        #endregion Rotate

        #region Copy

        /// <summary>
        /// Copy by XYZ offset. It mirrors the XYZ move handler with the copy tool class and
        /// caption.
        /// </summary>
        private void toolMenuItem_Tool3DCopyXYZ_Click( IView v, Guid classId )
        {
            DortaRo.Elements.MoveAndCopy.Tool3DCopyXYZ toolXYZ = new DortaRo.Elements.MoveAndCopy.Tool3DCopyXYZ(
        Application.ActiveDocument, Application.ActiveFoil, Resources.GetString( (int)LT.KopierenXYZ ) );

            // Same guide subscription as the move tools.
            toolXYZ.OnAddGuides += new DortaRo.Common.Tools.TorvolioTool3dUniversal.OnAddGuidesEventHandler( v_OnAddGuides );

            Application.ActiveDocument.ToolStack.Push( toolXYZ, true );
            // Same source point prompt as the XYZ move, applied after the push.
            toolXYZ.InitToolStack( Resources.GetString( (int)LT.BitteQuellpunktWaehlen ) );
        } 

        #endregion
        #endregion
        #endregion

        /// <summary>
        /// Runs the heat-flow calculation for the clicked view with false as its second argument.
        /// No tool is pushed by this handler.
        /// </summary>
        private void toolMenuItem_TestThermalOnly_Click( IView v, Guid classId )
        {
            try
            {
            
            // Any exception from the calculation is logged at error level with its stack trace and
            // not rethrown, so the click ends quietly on failure.
            CalculateHeatFlow( v, false );

            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

#endregion

    }

}
