/*
 * Holds roof shapes as children and recomputes their surfaces together, so that where two roofs
 * meet, each roof's surfaces are cut back by the others. RebuildSurfaces first has each child
 * rebuild its own surfaces. ComputeJointEdges then builds one split solid per roof, unions them,
 * and re-derives every registered crease's surfaces from that union through CalcSurfaceplanes.
 * Edge info is then computed, and FindOtherNeighbour applies extra pairwise cuts. The list
 * layerRoofmergegroupDatas is shared state: it is filled while the solids are built, and a
 * crease's position in it plus one is that crease's material id. RebuildTree and
 * ReplaceRoofInDocument wrap the rebuild, solid construction and dormer wall updates in a progress
 * dialog.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.GeoTools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Elements.Roof
{
 /// <summary>
 /// Only BaseRoofShape children can be added; any other type makes AddChildElement throw.
 /// </summary>
 [Serializable]
 public class BaseRoofMergeGroup:AECElement,IAECTreeElement,ICloneable
 {
  /// <summary>
  /// Edge type ids compared with CyRoofEdge.Info.TypeID and passed to FindEdge when neighbour edges
  /// are searched.
  /// </summary>
  private const int ValleyEdgeTypeId=1;
  private const int OpenEdgeTypeId=4;
  private const int RidgeEdgeTypeId=8;
  private const int FlatEdgeTypeId=9;
  /// <summary>
  /// Tolerance used by every FindEdge call in FindNeighbourTestEdge.
  /// </summary>
  private const double EdgeSearchPrecision=0.0001;
  /// <summary>
  /// Bit tested in ShapeProps.IsMergeGroupElement; when it is set, CreateSplitSolid skips cutting
  /// the roof solid by its footprint.
  /// </summary>
  private const int ComeFromSplitFlag=4;

  private BStory parentStory;
  /// <summary>
  /// One entry per crease that produced surfaces during the current ComputeJointEdges pass. An
  /// entry's position plus one is the material id given to that crease's solids, so
  /// CalcSurfaceplanes can read its faces back. Replaced by a new list at the start of each pass.
  /// </summary>
  private List<LayerRoofmergegroupHelper> layerRoofmergegroupDatas;
  /// <summary>
  /// Surfaces queued by AddHelper during FindOtherNeighbour, each with the solids to subtract from
  /// it; recreated on every FindOtherNeighbour call.
  /// </summary>
  private List<LayerRoofmergegroupHelper> layerRoofmergegroupDatas2;
  /// <summary>
  /// Cache of layer results used by CreateLayer. Stays null until RebuildSurfaces first runs, which
  /// sets a fresh empty list each time.
  /// </summary>
  private List<RoofSolidHelpElement> helpElements;
  /// <summary>
  /// Dialog shared by ConstructSolidGeometryEx, SetOverallProgress and the surface passes.
  /// ComputeJointEdges and CalcDefaultRoofsurfaces advance it only when it is non-null.
  /// </summary>
  private CyProgressDialog progress;
  /// <summary>
  /// Beam areas, NC beams and tie pieces found after reconstruction; they are reinserted once the
  /// document has loaded.
  /// </summary>
  private BaseObjectCollList deletedElements;

  #region Constructor & Destructor / 构造函数和析构函数

  public BaseRoofMergeGroup(Document doc,BStory story)
   :base(doc)
  {
   ParentStory=story;
  }

  /// <summary>
  /// Beyond what the base copy does, only ParentStory is carried over; CloneWithChildren adds the
  /// cloned children separately.
  /// </summary>
  public BaseRoofMergeGroup(BaseRoofMergeGroup source)
   :base(source)
  {
   ParentStory=source.ParentStory;
  }
  	
  //[Private] Serialization Constructor
  protected BaseRoofMergeGroup(SerializationInfo info,StreamingContext context)
   :base(info,context)
  {
  }

  #endregion

  #region Serializable members / 可序列化成员

  /// <summary>
  /// Writes no fields of its own, so the serialization constructor reads nothing beyond the base
  /// data.
  /// </summary>
  public override void GetObjectData(SerializationInfo info,StreamingContext context)
  {
   base.GetObjectData(info,context);
  }

  #endregion

  #region ICloneable Members / ICloneable 成员

  /// <summary>
  /// Gives the copy a new objectGuid; use CloneWithChildren when the children should be copied too.
  /// </summary>
  public override Object Clone()
  {
   return new BaseRoofMergeGroup(this)
   {
    objectGuid=Guid.NewGuid()
   };
  }

  /// <summary>
  /// Recursive copy with no type filter and guidsBeOver set, used as the undo snapshot.
  /// </summary>
  public override object CloneUndo()
  {
   return base.CloneWithChildren(null,true,null,true) as BaseRoofMergeGroup;
  }
  #endregion

  #region Insert2DRep & Insert3DRep / 二、三维视图中的显示

  /// <summary>
  /// Drawing is skipped entirely while the solids collection is empty; Insert3DRep does the same.
  /// </summary>
  public override void Insert2DRep(ViewMan2D viewMan)
  {
   if(solids.Count<1)
    return;
   base.Insert2DRep(viewMan);
  }

  public override void Insert3DRep(ViewMan3D viewMan)
  {
   if(solids.Count<1)
    return;
   base.Insert3DRep(viewMan);
  }
  #endregion

  #region	AECElement Methods / 对象操作
  public override int AddChildElement(IAECElement childElement,bool undoRedo)
  {
   if(childElement is BaseRoofShape)
    return base.AddChildElement(childElement,undoRedo);
   else throw new Exception("wrong object - type");   
  }

  #endregion

  #region ICBObject Members / ICBObject 成员


  public override void ConstructSolidGeometry()
  {
   ConstructSolidGeometryEx(false);
  }

  /// <summary>
  /// After load, surfaces are recomputed, and solids are rebuilt only when RebuildSurfaces returned
  /// true. Beam-related elements in the subtree are then remembered so they can be put back into
  /// the foil after loading.
  /// </summary>
  public override void OnReconstructSolidGeometry()
  {
   if(RebuildSurfaces(true,false))
   {
    ConstructSolidGeometryEx(false);
   }

   deletedElements=FindChildren(typeof(BaseBeamArea),true);
   deletedElements.AddRange(FindChildren(typeof(BaseNcBeam),true));
   deletedElements.AddRange(FindChildren(typeof(BeamTiePiece),true));
   // The load handler is hooked only when something needs reinserting; it unhooks itself on its
   // first call.
   if(deletedElements!=null&&deletedElements.Count>0)
   {
    Application.DocManager.DocumentLoaded+=new DocumentEventHandler(OnDocumentLoadedProgress);
   }
  }

  /// <summary>
  /// Runs once: it unsubscribes before doing anything else. It inserts into this group's foil each
  /// remembered element whose guid the document no longer finds, empties the list, and then clears
  /// parentless elements from the foil.
  /// </summary>
  private void OnDocumentLoadedProgress(DocumentEventArgs e)
  {
   // Removing a newly created delegate works because delegates compare equal by target and method.
   Application.DocManager.DocumentLoaded-=new DocumentEventHandler(OnDocumentLoadedProgress);
   foreach(var item in deletedElements)
   {
    if(Document.FindBaseObjectByGuid(item.ObjectGuid)==null)
     Document.Insert((BaseObject)item,Foil);
   }
   deletedElements.Clear();
   BaseRoofShape.RemoveParentlessElementsFromFoil(Document,Foil);
  }

  public override void OnReconstructReferences()
  {
   base.OnReconstructReferences();
  }

  #endregion

  /// <summary>
  /// Copies the group via the copy constructor and, when recursive, clones each child and adds it
  /// without undo. Roof shape clones get Document and ParentStory from their source; other clones
  /// get only Document.
  /// </summary>
  public override AECElement CloneWithChildren(TypeList types,bool recursive,Type recursiveStop,bool guidsBeOver)
  {
   BaseRoofMergeGroup cloned=new BaseRoofMergeGroup(this);
   if(recursive)
   {
    foreach(IAECElement child in Children)
    {
     AECElement x=(AECElement)child;
     BaseRoofShape br=x as BaseRoofShape;
     if(br!=null)
     {
      BaseRoofShape roof=(BaseRoofShape)br.CloneWithChildren(types,recursive,recursiveStop,guidsBeOver) as BaseRoofShape;
      roof.Document=br.Document;
      roof.ParentStory=br.ParentStory;
      cloned.AddChildElement(roof,false);
     }
     else
     {
      AECElement child_clone=x.CloneWithChildren(types,recursive,recursiveStop,guidsBeOver);
      child_clone.Document=x.Document;
      cloned.AddChildElement(child_clone,false);
     }
    }
   }
   return cloned;
  }

  public override string GetTypeName(TypeNameCase nameCase)
  {
   // Every case returns the same resource string.
   switch(nameCase)
   {
    case TypeNameCase.Title:
    case TypeNameCase.Sentence:
    default:
     return ResourceHelper.GetString("strRoofMergeGroup");
    case TypeNameCase.Upper:
     return ResourceHelper.GetString("strRoofMergeGroup");
    case TypeNameCase.Lower:
     return ResourceHelper.GetString("strRoofMergeGroup");
   }
  }

  /// <summary>
  /// When a roof shape child is deleted by a non-reactive action and Children holds fewer than two
  /// entries, the group dissolves. The remaining children are detached and removed, and then the
  /// group removes its own tree from the document inside an update bracket.
  /// </summary>
  protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
  {
   base.OnBaseObjectNotification(eventArgs);
   if(eventArgs.Sender is BaseRoofShapeEx)
   {
    switch(eventArgs.Description)
    {
     case BaseObjectEventDescription.Deleted:
      if(!eventArgs.Reactive&&Children.Count<2)
      {
       // Walking backwards keeps the indices of entries not yet visited valid while children are
       // removed.
       for(int i=Children.Count-1;i>=0;i--)
       {
        IAECElement child=Children[i];
        child.Parent=null;
        RemoveChildElement(child,false);
       }
       // The result of InitializeUpdate is passed back to FinalizeUpdate, which also clears
       // parentless foil elements.
       var init=InitializeUpdate();
       RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
       FinalizeUpdate(init);
      }
      break;
    }
   }
  }
  /// <summary>
  /// Exceptions from the base update are logged with their stack trace and are not rethrown.
  /// </summary>
  public override void UpdateModified(BaseObjectEventArgs eventArgs)
  {
   try
   {
    base.UpdateModified(eventArgs);
   }
   catch(Exception e)
   {
    Logging.Log(this,e.StackTrace,LoggingType.Error);
    return;
   }
  }

  public override Boolean IsHandledByAECManagerIntersection()
  {
   return true;
  }

  public override void InitDelegates(TreeMutationReason reason)
  {
   base.InitDelegates(reason);
  }

  public override void UpdateTree(Document.UndoMode undoMode,
   object updateData,
   Boolean reactive,Boolean replace,Boolean sendEvents)
  {
   base.UpdateTree(undoMode,updateData,reactive,replace,sendEvents);
  }

  /// <summary>
  /// After the base finalize, parentless elements are removed from the foil; any exception raised
  /// there is swallowed.
  /// </summary>
  public override void FinalizeUpdate(Boolean initializeResult)
  {
   base.FinalizeUpdate(initializeResult);
   try
   {
    BaseRoofShape.RemoveParentlessElementsFromFoil(Document,Foil);
   }
   catch
   {
   }
  }

  /// <summary>
  /// Full rebuild with six progress steps. A beam area passed as data is rebuilt first, and a child
  /// roof passed as data gets its buffered roof restored. Surfaces are then rebuilt, solids
  /// constructed and dormer walls updated. Clipping is re-enabled in the finally block only when
  /// DisableClipping reported it had been on.
  /// </summary>
  public virtual void RebuildTree(AECElement sender,object data)// null
  {
   Boolean clip=AECManager.DisableClipping();
   CyProgressDialog progress=null;

   DormerToolBase.ClearRoofSurfaceBuffer();
   try
   {
    /// Wenn eine Bebetonungsfläche übergeben wird, soll die Bebetonungsfläche neu berechnet werden.
    BaseBeamArea beamArea=data as BaseBeamArea;
    if(beamArea!=null)
    {
     beamArea.RebuildTree(null,null);
    }

    /// Das alte Dach muss vor dieser Aktion im RoofShape-bufferfeld gespeichert werden.
    BaseRoofShape oldRoof=null;
    // The buffered roof is restored only for a roof that is actually a child, and the buffer is
    // cleared so that the same roof is not restored again.
    BaseRoofShape mergeChildRoof=data as BaseRoofShape;
    if(mergeChildRoof!=null&&Children.IndexOf(mergeChildRoof)>=0)
    {
     oldRoof=mergeChildRoof.ShapeProps.TheRoofBuffer;
    }
    if(oldRoof!=null)
    {
     mergeChildRoof.ReplaceRoof(oldRoof,false);
     mergeChildRoof.ShapeProps.TheRoofBuffer=null;
    }

    //新建一个进度表
    progress=new CyProgressDialog();
    progress.Text=ResourceHelper.GetString("strRoofMergeProgressTitle");
    progress.OverallText=ResourceHelper.GetString("strRoofStructureProgressInitializing");
    progress.ShowBothBars=false;
    progress.Show(Application.MDIWindow);

    // The six increments below bring the bar exactly to this maximum.
    progress.OverallMaximum=6;

    progress.OverallText=ResourceHelper.GetString("strRoofMergeProgressMerging");
    progress.OverallValue++;
    RebuildSurfaces(true,false);

    progress.OverallValue++;
    progress.OverallText=ResourceHelper.GetString("strRoofStructureProgressTitle");
    progress.OverallValue++;

    ConstructSolidGeometryEx(false);

    progress.OverallValue++;
    progress.OverallText=ResourceHelper.GetString("strProgressRoofUpdateDormerWalls");
    progress.OverallValue++;

    UpdateDormerWalls();

    progress.OverallValue++;
   }
   catch(Exception e)
   {
    Logging.Log(this,e.StackTrace,LoggingType.Error);
   }
   finally
   {
    if(clip)
     AECManager.EnableClipping();
    if(progress!=null)
    {
     progress.Close();
     progress=null;
    }
   }
  }

  /// <summary>
  /// Updates every BaseWall found in the subtree, with clipping off, and returns whether any wall
  /// was found. An exception is logged and returns false.
  /// </summary>
  private Boolean UpdateDormerWalls()
  {
   Boolean clip=AECManager.DisableClipping();
   try
   {
    BaseObjectCollList children=FindChildren(typeof(BaseWall),true);
    if(children.Count>0)
    {
     foreach(var item in children)
     {
      AECManager.UpdateOneWall((BaseWall)item,false);
     }
    }
    return children.Count>0;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return false;
   }
   finally
   {
    if(clip)
     AECManager.EnableClipping();
   }
  }

  /// <summary>
  /// Takes the whole tree out of the document, removes or replaces the old roof, optionally
  /// recomputes surfaces, rebuilds solids, and reinserts the tree into the foil it was in. Returns
  /// false on null input or on any exception, which is logged.
  /// </summary>
  public  Boolean ReplaceRoofInDocument(DocumentReplaceParameter para)
  {
   if(para==null)
   {
    return false;
   }
   CyProgressDialog progress=null;
   try
   {
    BaseRoofShape oldRoof=null;
    // The old roof is used only when both roofs are given. If newRoof is null, nothing is removed
    // or replaced, even with removeOldRoof set. A non-child old roof throws and ends in the catch
    // block, returning false.
    if(para.newRoof!=null&&para.oldRoof!=null)
    {
     if(Children.IndexOf(para.oldRoof)<0)
      throw new Exception("The Roof is'n a child BaseRoofMergeGroup");
     oldRoof=para.oldRoof;
    }

    //新建一个进度表
    progress=new CyProgressDialog();
    progress.Text=ResourceHelper.GetString("strRoofStructureProgressTitle");
    progress.OverallText=ResourceHelper.GetString("strRoofStructureProgressInitializing");
    progress.ShowBothBars=false;
    progress.Show(Application.MDIWindow);
    // Without computeSurfaces, the increments below add up to exactly nine.
    int progressCount=9;

    progress.OverallMaximum=progressCount;
    // The returned flag decides whether all view managers are enabled again at the end.
    Boolean enableAllViewMans=BatiUtils.GetDisableAllViewMans(Document);
    progress.OverallValue++;
    // The foil is captured before RemoveTreeFromDocument so that InsertTreeToDocument puts the
    // tree back into the same foil.
    BFoil tmpTheFoil=Foil;
    RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

    progress.OverallValue++;
    if(oldRoof!=null)
    {
     if(para.removeOldRoof)
     {
      RemoveChildElement(para.oldRoof,false);
     }
     else
     {
      oldRoof.ReplaceRoof(para.newRoof,false);
     }
    }


    if(para.computeSurfaces)
    {
     progress.OverallText=ResourceHelper.GetString("strProgressComputeRoofstyle");
     progress.OverallValue++;
     var b=RebuildSurfaces(true,false);
     progress.OverallValue++;
    }

    progress.OverallText=ResourceHelper.GetString("strRoofMergeProgressConstructSolidGeometry");
    progress.OverallValue++;
    ConstructSolidGeometryEx(false);

    progress.OverallValue++;
    progress.OverallText=ResourceHelper.GetString("strProgressRoofInsertComponents");
    progress.OverallValue++;
    InsertTreeToDocument(TreeArgs.defaultTreeArgs,tmpTheFoil,true);

    progress.OverallValue++;

    progress.OverallText=ResourceHelper.GetString("strProgressRoofUpdateDormerWalls");
    progress.OverallValue++;
    UpdateDormerWalls();

    progress.OverallValue++;
    if(enableAllViewMans)
    {
     Document.EnableAllViewMans(true);
    }
    progress.OverallValue++;
    return true;
   }
   catch(Exception e)
   {
    Logging.Log(this,e.StackTrace,LoggingType.Error);
    return false;
   }
   finally
   {
    if(progress!=null)
    {
     progress.Close();
     progress=null;
    }
   }
  }

  /// <summary>
  /// 为合并组中的每个child执行构建实体的过程
  /// </summary>
  /// <param name="showProgress"></param>
  public void ConstructSolidGeometryEx(Boolean showProgress)
  {
   try
   {
    progress=null;
    if(showProgress)
    {
     progress=new CyProgressDialog();
     progress.Text=ResourceHelper.GetString("strRoofMergeProgressTitle");
     progress.OverallText=ResourceHelper.GetString("strRoofMergeProgressConstructSolidGeometry");
     progress.ShowBothBars=false;
     progress.Show(Application.MDIWindow);
     progress.OverallMaximum=Children.Count;
    }
    foreach(IAECElement child in Children)
    {
     ((BaseRoof)child).ConstructSolidGeometry();
     if(progress!=null)
      progress.OverallValue++;
    }
   }
   catch(Exception x)
   {
    Logging.Log(this,x.StackTrace,LoggingType.Error);
   }
   finally
   {
    if(progress!=null)
    {
     this.progress.Close();
     this.progress=null;
    }
   }

  }


  /// <summary>
  /// Creates the shared dialog on request with 1 + 2 × children steps, or 3 + 2 × children when
  /// computeSurfaces is set. For example, three children give 7 or 9 steps.
  /// </summary>
  private void SetOverallProgress(Boolean computeSurfaces,Boolean showProgress)
  {
   progress=null;
   if(showProgress)
   {
    progress=new CyProgressDialog();
    progress.Text=ResourceHelper.GetString("strRoofMergeProgressTitle");
    progress.OverallText=ResourceHelper.GetString("strRoofMergeProgressTitleInitializing");
    progress.ShowBothBars=false;
    progress.Show(Application.MDIWindow);
    progress.OverallMaximum=1+Children.Count*2;
    if(computeSurfaces)
     progress.OverallMaximum=3+Children.Count*2;
   }
  }

  private void SetOverallText()
  {
   if(progress!=null)
    progress.OverallText=ResourceHelper.GetString("strRoofMergeProgressMerging");
  }

  /// <summary>
  /// Resets the layer cache, has each child rebuild its surfaces, and joins the roofs that
  /// succeeded. With allLayers, the bottom claddings of all roof children and then their top
  /// claddings are joined as two more separate passes. Each pass replaces layerRoofmergegroupDatas.
  /// Returns false on an exception; the dialog is closed in every case.
  /// </summary>
  public Boolean RebuildSurfaces(Boolean allLayers,Boolean showProgress)
  {
   try
   {
    helpElements=new List<RoofSolidHelpElement>();
    SetOverallProgress(allLayers,showProgress);
    List<CyRoofStyle> theRoofs=CalcDefaultRoofsurfaces(allLayers);
    SetOverallText();
    CalcJointEdges(theRoofs);
    if(allLayers)
    {
     List<AECRoofElement> children=FindAECRoofElementChildren();
     List<CyRoofStyle> theRoofBottoms=new List<CyRoofStyle>();
     foreach(var item in children)
      theRoofBottoms.Add(item.RoofCladdingBottom);
     CalcJointEdges(theRoofBottoms);
     List<CyRoofStyle> theRoofTops=new List<CyRoofStyle>();
     foreach(var item in children)
      theRoofTops.Add(item.RoofCladdingTop);
     CalcJointEdges(theRoofTops);
    }
    return true;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return false;
   }
   finally
   {
    if(progress!=null)
    {
     progress.Close();
     progress=null;
    }
   }
  }

  /// <summary>
  /// Returns one child's layer surface; the layer is always computed for all children together and
  /// cached per help element. A cache entry is reused when TestCreate returns false for it.
  /// Otherwise all layers are computed, stored on helpEle.Tag, and helpEle is added to the cache.
  /// Returns null if the child is not a roof child or on an exception.
  /// </summary>
  public CyRoofStyle CreateLayer(AECRoofElement baseRoofEle,RoofSolidHelpElement helpEle)
  {
   try
   {
    CyRoofStyle ret=null;
    if(helpElements==null)
    {
     RebuildSurfaces(true,true);
    }
    if(helpElements==null)
    {
     return null;
    }
    // The position among roof children matches the order in which CalcLayerRoofsurfaces builds its
    // list, since both iterate the same filtered children.
    int childIndex=FindAECRoofElementChildren().IndexOf(baseRoofEle);
    if(childIndex<0)
    {
     return null;
    }
    /// 查找已有help元素的数据
    RoofSolidHelpElement helpEleFinded=null;
    foreach(RoofSolidHelpElement thisHelpEle in helpElements)
    {
     Boolean testRet=RoofSolidHelpElement.TestCreate(helpEle,thisHelpEle);
     // A false result from TestCreate is treated as a match with the existing entry.
     if(!testRet)
     {
      helpEleFinded=thisHelpEle;
      break;
     }
    }
    if(helpEleFinded!=null)
    {
     LayerRoofStyles boosterPreperRet=helpEleFinded.Tag as LayerRoofStyles;
     if(boosterPreperRet.roofs!=null)
     {
      ret=boosterPreperRet.roofs[childIndex];
     }
    }
    else
    {
     LayerRoofStyles boosterPreperRet=new LayerRoofStyles(CalcLayerRoofsurfaces(helpEle));
     if(boosterPreperRet.roofs!=null)
     {
      helpEle.Tag=boosterPreperRet;
      helpElements.Add(helpEle);
      ret=boosterPreperRet.roofs[childIndex];
     }
    }
    return ret;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Creates one layer per roof child at helpEle.distance with helpEle.layerProps, links each layer
  /// back to its child, and joins them. The list keeps child order so callers can index into it.
  /// Returns null on an exception.
  /// </summary>
  private List<CyRoofStyle> CalcLayerRoofsurfaces(RoofSolidHelpElement helpEle)
  {
   try
   {
    List<AECRoofElement> children=FindAECRoofElementChildren();
    List<CyRoofStyle> theRoofs=new List<CyRoofStyle>();
    foreach(var item in children)
    {
     CyRoofStyle someRoof=CyRoofStyle.CreateLayer(item.Roof,helpEle.distance,helpEle.layerProps);
     someRoof.BaseObjectReference=item;
     theRoofs.Add(someRoof);
    }
    CalcJointEdges(theRoofs);
    return theRoofs;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Same lookup as CreateLayer, but it recomputes every time and caches nothing.
  /// </summary>
  public CyRoofStyle ComputeLayer(AECRoofElement baseRoofEle,RoofSolidHelpElement helpEle)
  {
   try
   {
    int childIndex=FindAECRoofElementChildren().IndexOf(baseRoofEle);
    if(childIndex<0)
    {
     return null;
    }
    return CalcLayerRoofsurfaces(helpEle)[childIndex];
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  public BStory ParentStory
  {
   get
   {
    return parentStory;
   }
   set
   {
    parentStory=value;
   }
  }

  /// <summary>
  /// Keeps only AECRoofElement children, in their original order; indices into this list select
  /// results from the layer lists.
  /// </summary>
  private List<AECRoofElement> FindAECRoofElementChildren()
  {
   List<AECRoofElement> children=new List<AECRoofElement>();
   foreach(IAECElement child in Children)
   {
    AECRoofElement tmpChild=child as AECRoofElement;
    if(tmpChild!=null)
    {
     children.Add(tmpChild);
    }
   }
   return children;
  }

  /// <summary>
  /// Only children whose RebuildSurfaces returns true contribute their roof, so the result can be
  /// shorter than the child list; progress still advances once per child.
  /// </summary>
  private List<CyRoofStyle> CalcDefaultRoofsurfaces(Boolean allLayers)
  {
   List<AECRoofElement> children=FindAECRoofElementChildren();
   List<CyRoofStyle> theRoofs=new List<CyRoofStyle>();
   foreach(var item in children)
   {
    if(item.RebuildSurfaces(allLayers))
     theRoofs.Add(item.Roof);
    if(progress!=null)
     progress.OverallValue++;
   }
   return theRoofs;
  }

  /// <summary>
  /// Keeps surfaces whose crease data is a RoofCrease and that do not come from a dormer, and only
  /// when the crease has a parent section.
  /// </summary>
  public Poly3List GetRoofPolygons0(CyRoofCreaseBase crease)
  {
   Poly3List polyList=new Poly3List();
   for(int i=0;i<crease.GetSurfaceCount();i++)
   {
    CyRoofSurface surface=crease.GetSurface(i);
    if(surface.Crease.CreaseDataReference is RoofCrease&&crease.ParentSection!=null
      &&!surface.IsFromDormer)
    {
     polyList.Add(surface);
    }
   }
   return polyList;
  }
  //-----------------------------------
  private Solid GetCremoveSolid(CyRoofStyle roof,CyRoofSection section)
  {
   try
   {
    CyRoofCreaseBase crease=section.GetCrease(0);
    double height=crease.EavesHeight;

    var zmin=roof.Min.z-20-1; // 1: 绕开边界点
    // If the eaves lie below that start, the box is forced to begin one unit under the eaves.
    if(zmin>height) zmin=height-1;
    var xyAdd=20.0;
    var extAdd=crease.Overhang+20;
    var zAdd=height-zmin;
    Line3 line=new Line3(section.BaseLine);
    Vector3 vec=line.p2-line.p1;
    Vector3 box0=new Vector3(xyAdd*2+vec.Length,extAdd,zAdd);
    Solid cremoveSolid=new Solid();
    cremoveSolid.Box(box0);
    /// 先偏移，再旋转
    var tranMatx=Matrix34.Translation(-xyAdd,-extAdd,zmin);
    /// BaseLine始终指向屋内，所以应该靠下面的方向
    tranMatx=tranMatx*Matrix34.FromTwoPoints(line.p1,line.p2);
    cremoveSolid.Transform(new Matrix4(tranMatx));
    return cremoveSolid;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Unions the crease surface solids of each non-verge section, subtracts the GetCremoveSolid box
  /// from each section, and registers each contributing crease in layerRoofmergegroupDatas. Returns
  /// null on an exception.
  /// </summary>
  private Solid CalcRoofSolid(CyRoofStyle roof)
  {
   try
   {
    Solid ret=new Solid();
    for(int k=0;k<roof.GetSectionCount();k++)
    {
     CyRoofSection section=roof.GetSection(k);
     if(section.GetCrease(0).IsVerge) // Giebel
      continue;
     Solid sectionSolid=new Solid();
     for(int creaseIndex=0;creaseIndex<section.GetCreaseCount();creaseIndex++)
     {
      Solid creaseSolid=new Solid();
      CyRoofCreaseBase crease=section.GetCrease(creaseIndex);
      Poly3List surfaceList=GetRoofPolygons0(crease);
      if(surfaceList.Count>0)
      {
       LayerRoofmergegroupHelper help=new LayerRoofmergegroupHelper(section,crease,null);
       layerRoofmergegroupDatas.Add(help);
       // Read after Add, so it is the one-based position of this crease's helper and serves as the
       // material id.
       int rofIndex=layerRoofmergegroupDatas.Count;
       foreach(Poly3 polygon in surfaceList)
       {
        CyRoofSurface roofsurface=(CyRoofSurface)polygon;
        Solid someSolid= AECRoofElement.CreateRoofsurfaceInvertSolid(false,roof,roofsurface,rofIndex,0);
        if(someSolid!=null)
        {
         creaseSolid=Solid.Union(creaseSolid,someSolid);
        }
       }
       sectionSolid=Solid.Union(sectionSolid,creaseSolid);
      }
     }
     Solid cremoveSolid=GetCremoveSolid(roof,section);
     if(cremoveSolid!=null)
     {
      sectionSolid.Difference(cremoveSolid);
     }
     ret.Union(sectionSolid);
    }
    return ret;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Contour 0 of facesPolys is treated as the outer boundary; each later contour becomes a hole on
  /// rofSurface. A contour is reversed first when its normal is nearly opposite to the surface
  /// normal, meaning a dot product below -0.9.
  /// </summary>
  private void RetriveSurfaceHoles(CyRoofSurface rofSurface,Poly3Ex facesPolys,Boolean clearHolesFirst)
  {
   if(clearHolesFirst&&rofSurface.Holes!=null)
   {
    rofSurface.Holes.Clear();
   }

   if(facesPolys.Contours.Count>1)
   {
    Plane holePlane=rofSurface.GetPolygonPlane();
    for(int ct=1;ct<facesPolys.Contours.Count;ct++)
    {
     Plane contourPlane=facesPolys[ct].GetPolygonPlane();
     if(Vector3.DotProduct(holePlane.Normal,contourPlane.Normal)<-0.9)
     {
      facesPolys[ct].Revert();
     }
     CyRoofSurface tmpSurface=new CyRoofSurface();
     tmpSurface.SetCoordinates(facesPolys[ct]);
     rofSurface.AddHole(tmpSurface);
    }
   }
  }

  private void CalcJointEdges(List<CyRoofStyle> roofs)
  {
   ComputeJointEdges(roofs);
  }

  private Solid GetIntersectSolid(CyRoofStyle roof,CyRoofSection section)
  {
   return GetIntersectSolid(roof,section,0);
  }

  /// <summary>
  /// Box along the base line spanning from Min.z - 21 to Max.z + 1. For roof z from 0 to 300, it
  /// reaches from -21 to 301, a height of 322. For later creases, the box is shifted along its
  /// depth axis by the x coordinate where this crease's rafter line meets the previous crease's
  /// rafter line.
  /// </summary>
  private Solid GetIntersectSolid(CyRoofStyle roof,CyRoofSection section,int creaseIndex)
  {
   try
   {
    Solid fillSolid=null;
    CyRoofCreaseBase crease=section.GetCrease(creaseIndex);
    double zmax=roof.Max.z+1;
    double zmin=roof.Min.z-20-1; // 1: 绕开边界点
    // Triggers only when Min.z exceeds Max.z by more than 22.
    if(zmin>zmax) zmin=zmax-1;
    var xyAdd=20.0;
    var extAdd=crease.Overhang+20;
    var zAdd=zmax-zmin;
    Line3 line=new Line3(section.BaseLine);
    Vector3 vec=line.p2-line.p1;
    Vector3 box0=new Vector3(xyAdd*2+vec.Length,extAdd,zAdd);
    fillSolid=new Solid();
    fillSolid.Box(box0);
    ///偏移量计算
    double offsetExtDir=0;
    if(creaseIndex>0) /// 设置偏移量，裁剪前片屋顶加出挑时，后续的需要减去后一个屋顶的出挑
    {
     Line2 line2_1=section.GetCrease(creaseIndex-1).GetRafterLine();
     Line2 line2_2=crease.GetRafterLine();
     IntersectionResult result=line2_1.Intersection(line2_2);
     if(result.IsIntersecting
       &&result.Intersection2!=null)
     {
      offsetExtDir=result.Intersection2.x;
     }
    }

    Matrix34 tranMatx=Matrix34.Translation(-xyAdd,-extAdd+offsetExtDir,zmin);
    /// BaseLine始终指向屋内，所以应该靠下面的方向
    tranMatx=tranMatx*Matrix34.FromTwoPoints(line.p1,line.p2);
    fillSolid.Transform(new Matrix4(tranMatx));
    return fillSolid;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// 创建一个填充实体
  /// </summary>
  /// <param name="index"></param>
  /// <param name="roof"></param>
  private Solid FillRoofClip(Int32 index,CyRoofStyle roof)
  {
   try
   {
    CyRoofSection section=roof.GetSection(index);
    CyRoofCreaseBase crease=section.GetCrease(0);
    if(!crease.IsVerge)
    {
     return null;
    }
    if(crease.Overhang<0.001)
    {
     return null;
    }
    /// 确定左右偏移的下标
    var current=index;
    var next=current+1;
    var last=current-1;
    var sectionCount=roof.GetSectionCount();
    if(next>=sectionCount)
     next=0;
    if(last<0)
     last=sectionCount-1;
    /// 比较与上一边和下一边的距离
    CyRoofSection nextSection=roof.GetSection(next);
    CyRoofSection lastSection=roof.GetSection(last);
    var dralen2=section.BaseLine.GetDistanceTo(lastSection.BaseLine.p1);
    var dralen1=section.BaseLine.GetDistanceTo(nextSection.BaseLine.p2);
    if(dralen2<0.01||dralen1<0.01)
    {
     return null;
    }
    return GetIntersectSolid(roof,section,0);
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Builds a roof's split solid: the union of crease surface solids over all non-verge sections,
  /// with later overhanging creases clipped by GetIntersectSolid. Base line start points of
  /// non-dormer sections form a footprint. Unless the split flag is set, a box minus the swept
  /// footprint is lowered and subtracted, removing the parts of the solid outside the footprint
  /// near the roof's minimum height.
  /// </summary>
  private Solid CreateSplitSolid(CyRoofStyle roof)
  {
   try
   {
    Poly3 points=new Poly3();
    Solid catSolid=new Solid();
    for(int k=0;k<roof.GetSectionCount();k++)
    {
     CyRoofSection section=roof.GetSection(k);
     if(!section.IsDormer)
     {
      // Points are collected before the verge check, so gable sections still shape the footprint.
      points.Points.Add(new Vector3(section.BaseLine.p1));
     }

     if(section.GetCrease(0).IsVerge) // Giebel
      continue;
     Solid sectionSolid=new Solid();
     for(int creaseIndex=0;creaseIndex<section.GetCreaseCount();creaseIndex++)
     {
      Solid creaseSolid=new Solid();
      CyRoofCreaseBase crease=section.GetCrease(creaseIndex);
      Poly3List surfaceList=GetRoofPolygons0(crease);
      if(surfaceList.Count>0)
      {
       LayerRoofmergegroupHelper help=new LayerRoofmergegroupHelper(section,crease,null);
       var surfaceHoles=new Poly3List();
       help.holes=surfaceHoles;
       layerRoofmergegroupDatas.Add(help);
       // The one-based helper position becomes the material id of this crease's solids, which
       // CalcSurfaceplanes relies on.
       int rofIndex=layerRoofmergegroupDatas.Count;
       foreach(Poly3 polygon in surfaceList)
       {
        CyRoofSurface roofsurface=(CyRoofSurface)polygon;
        if(roofsurface.Holes!=null&&roofsurface.Holes.Count>0)
        {
         foreach(var holeItem in roofsurface.Holes)
         {
          var hole=(CyRoofSurface)holeItem;
          surfaceHoles.Add(hole);
         }
        }

        Solid someSolid=AECRoofElement.CreateRoofsurfaceInvertSolid(false,roof,roofsurface,rofIndex,0);
        if(someSolid!=null)
        {
         creaseSolid=Solid.Union(creaseSolid,someSolid);
        }
       }
       // Only creases after the first that have an overhang are clipped, using the box that starts
       // at the rafter intersection with the previous crease.
       if(creaseIndex>0&&crease.Overhang>0.0001)
       {
        ///如果是出挑过长的情况，需要与前一个减去。
        Solid fillSolid=GetIntersectSolid(roof,section,creaseIndex);
        if(fillSolid!=null)
        {
         creaseSolid.Difference(fillSolid);
        }
       }

       sectionSolid=Solid.Union(sectionSolid,creaseSolid);
      }
     }
     catSolid.Union(sectionSolid);
    }
    var needAdd=true;
    var bro=roof.BaseObjectReference as BaseRoofShape;
    if(bro!=null&&FlagSet.AnyFlagsSet(bro.ShapeProps.IsMergeGroupElement,ComeFromSplitFlag))
    {
     needAdd=false;
    }
    if(needAdd)
    {
     // For a footprint of 1000 × 600 with min corner (0, 0), the box is 1040 × 640 × 40 at (-20,
     // -20, Min.z - 1). After the drop of 21 it spans Min.z - 22 to Min.z + 18.
     var box3=points.GetBBox();
     Solid solidBox=new Solid();
     Vector3 boxVec=new Vector3(20+20+box3.Width,20+20+box3.Depth,20+20);
     solidBox.Box(boxVec);
     solidBox.Translate(new Vector3(-box3.min.x-20,-box3.min.y-20,roof.Min.z-1));

     Vector3 sweepDir=new Vector3(0,0,20+20+2);
     Solid sweepSolid=new Solid();
     sweepSolid.Sweep(points,sweepDir);
     sweepSolid.Translate(new Vector3(0,0,roof.Min.z-2));
     solidBox.Difference(sweepSolid);
     /// 压下去
     solidBox.Translate(new Vector3(0,0,-21));

     catSolid.Difference(solidBox);
    }
    return catSolid;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Re-derives the surfaces of one registered crease. Each surface solid, tagged with material
  /// index + 1, has a clone of the merged solid subtracted, and the faces that still carry that
  /// material are read back. These faces are normalised, assigned to existing surfaces in order,
  /// extra ones are added and surplus surfaces removed, and collected holes are reattached. If no
  /// face remains, the crease's surfaces are cleared.
  /// </summary>
  private void CalcSurfaceplanes(Int32 helpRoofDataIndex,Solid roofsolid)
  {
   try
   {
    LayerRoofmergegroupHelper layerRoofmergegroupHelper=layerRoofmergegroupDatas[helpRoofDataIndex];
    CyRoofCreaseBase crease=layerRoofmergegroupHelper.crease;
    Poly3ExList polygons=new Poly3ExList();
    foreach(CyRoofSurface surface in crease.Surfaces)
    {
     CyRoofStyle roof=crease.ParentSection.ParentRoof;
     Solid surfaceSolid=AECRoofElement.CreateRoofsurfaceInvertSolid(true,roof,surface,helpRoofDataIndex+1,-1);
     if(surfaceSolid!=null)
     {
      surfaceSolid.Difference(roofsolid.Clone() as Solid);
      Poly3ExList spList=surfaceSolid.GetFacesPolysMaterialSpecific(helpRoofDataIndex+1,true);
      if(spList!=null&&spList.Count>0)
      {
       polygons.AddRange(spList);
      }
     }
    }
    if(polygons.Count>0)
    {
     // With 3 faces and 2 surfaces, surfaces 0 and 1 are updated and face 2 becomes a new surface.
     // With 1 face and 3 surfaces, surface 0 is updated and the last loop removes surfaces 2 and
     // then 1.
     var shapeCount=Util.Min(polygons.Count,crease.Surfaces.Count);
     for(Int32 number=0;number<polygons.Count;number++)
     {
      Poly3Ex subPolygon=polygons[number];
      var surfacePlane=subPolygon.GetPolygonPlane();
      // Faces whose normal points down are reversed so that every surface faces upward.
      if(surfacePlane!=null&&surfacePlane.Normal.z<-0.00001)
      {
       subPolygon.Revert();
      }
      foreach(Poly3 contor in subPolygon.Contours)
      {
       contor.RemoveUnnecessaryPoints();
      }
     }
     for(int i=0;i<shapeCount;i++)
     {
      Poly3Ex ex0=polygons[i];
      if(ex0.ContourCount>0)
      {
       CyRoofSurface surf0=crease.GetSurface(i);
       surf0.SetCoordinates(ex0[0]);
       RetriveSurfaceHoles(surf0,ex0,true);
      }
     }
     for(int i=shapeCount;i<polygons.Count;i++)
     {
      Poly3Ex ex0=polygons[i];
      if(ex0.ContourCount>0)
      {
       CyRoofSurface surf0=new CyRoofSurface();
       surf0.SetCoordinates(ex0[0]);
       RetriveSurfaceHoles(surf0,ex0,true);
       crease.AddSurface(surf0);
      }
     }
     for(int i=crease.Surfaces.Count;i>polygons.Count;i--)
     {
      crease.RemoveSurface(crease.GetSurface(i-1));
     }
     if(layerRoofmergegroupHelper.holes!=null&&layerRoofmergegroupHelper.holes.Count>0)
     {
      foreach(CyRoofSurface basesuf in crease.Surfaces)
      {
       foreach(var holeItem in layerRoofmergegroupHelper.holes)
       {
        var holesuf=(CyRoofSurface)holeItem;
        Poly3List basepolylist=new Poly3List();
        basepolylist.Add(basesuf);
        // The hole is attached when subtracting the surface from it leaves nothing, meaning the
        // hole lies within the surface.
        Poly3List res=Poly3W.Difference(holesuf,basepolylist);
        if(res==null||res.Count<1)
        {
         basesuf.AddHole(holesuf);
         continue;
        }
       }
      }
     }
    }
    /// 为了防止某些屋顶没有面（没相交）而导致错误
    else
    {
     crease.Surfaces.Clear();
    }
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
   }
  }
  /// <summary>
  /// 计算各个屋面层，参数为各个屋面层数组
  /// </summary>
  /// <param name="roofs">屋顶参数类</param>
  private void ComputeJointEdges(List<CyRoofStyle> roofs)
  {
   layerRoofmergegroupDatas=new List<LayerRoofmergegroupHelper>();
   // The large start value ensures the first roof sets the minimum. For Min.z values of 0 and 120,
   // both roofs end up with 0; an empty list changes nothing.
   double minZ=1e+99;
   foreach(var item in roofs)
   {
    minZ=Math.Min(minZ,item.Min.z);
    /// 作用：为了剔除旧屋顶中的出挑，计算缝
    AECRoofElement.RemoveSpacesBetweenEdges(item);
   }
   foreach(var item in roofs)
   {
    item.Min.z=minZ;
   }
   Solid mergeSolid=new Solid();
   foreach(CyRoofStyle roof in roofs)
   {
    Solid roofSolid=CreateSplitSolid(roof);
    if(roofSolid!=null)
    {
     mergeSolid.Union(roofSolid);
    }
    if(progress!=null)
     progress.OverallValue++;
   }
   for(Int32 helpRoofDataIndex=0;helpRoofDataIndex<layerRoofmergegroupDatas.Count;helpRoofDataIndex++)
   {
    CalcSurfaceplanes(helpRoofDataIndex,mergeSolid);
   }
   // Edge info must be computed before FindOtherNeighbour, which reads each edge's TypeID and
   // NeighbourEdge.
   CalcRoofEdgeInfo roofInfor=new CalcRoofEdgeInfo(roofs);
   roofInfor.Calc();
   if(FindOtherNeighbour())
   {
    roofInfor.Calc();
   }
   if(progress!=null)
    progress.OverallValue++;
  }

  /// <summary>
  /// Collects ridge or flat edges whose ends differ in height and tests each against its neighbour
  /// edge. For the surfaces queued by AddHelper, it subtracts their cutter solids and keeps the
  /// result only when exactly one face with material 1 remains. Returns whether any surface was
  /// queued; errors on one surface are logged and skipped.
  /// </summary>
  private Boolean FindOtherNeighbour()
  {
   try
   {
    layerRoofmergegroupDatas2=new List<LayerRoofmergegroupHelper>();
    List<TestNeighbourData> testDatas=new List<TestNeighbourData>();

    for(Int32 helpRoofDataIndex=0;helpRoofDataIndex<layerRoofmergegroupDatas.Count;helpRoofDataIndex++)
    {
     CyRoofCreaseBase crease=layerRoofmergegroupDatas[helpRoofDataIndex].crease;
     foreach(CyRoofSurface surface in crease.Surfaces)
     {
      foreach(CyRoofEdge edge in surface.Points)
      {
       if(edge.Info!=null)
       {
        var type=edge.Info.TypeID;
        if(type==RidgeEdgeTypeId||
         type==FlatEdgeTypeId)
        {
         // Only sloped edges are tested, meaning the start and end heights differ by more than
         // 0.00001.
         if(Math.Abs(edge.z-edge.P2.z)>0.00001)
         {
          testDatas.Add(new TestNeighbourData(edge));
         }
        }
       }
      }
     }
    }
    foreach(TestNeighbourData item in testDatas)
    {
     // Skips entries already marked because they were the neighbour edge of an earlier successful
     // pair.
     if(item.isTested)
      continue;
     CyRoofEdge edge1=null,edge2=null;
     var ret=TestNeighbourPair(item,out edge1,out edge2);
     if(ret)
     {
      item.isTested=true;
      CyRoofEdge edge1_a=item.edge.Info.NeighbourEdge;
      if(edge1_a!=null)
      {
       foreach(TestNeighbourData otherItem in testDatas)
       {
        if(otherItem.edge.Equals(edge1_a))
        {
         otherItem.isTested=true;
        }
       }
      }
     }
    }
    foreach(LayerRoofmergegroupHelper help in layerRoofmergegroupDatas2)
    {
     try
     {
      if(help.diffSolids!=null&&help.diffSolids.Count>0)
      {
       CyRoofStyle roof=help.surface.Crease.ParentSection.ParentRoof;
       Solid surfaceSolid=AECRoofElement.CreateRoofsurfaceInvertSolid(true,roof,help.surface,1,-1);
       foreach(var sd in help.diffSolids)
       {
        surfaceSolid.Difference(sd);
       }
       Poly3ExList spList=surfaceSolid.GetFacesPolysMaterialSpecific(1,true);
       if(spList!=null&&spList.Count==1)
       {
        Poly3Ex surftmp=spList[0];
        if(surftmp.ContourCount>0)
        {
         foreach(Poly3 contor in surftmp.Contours)
         {
          contor.RemoveUnnecessaryPoints();
         }
         // Unlike CalcSurfaceplanes, the result is always reversed and the existing holes are
         // kept.
         surftmp.Revert();
         help.surface.SetCoordinates(surftmp[0]);
         RetriveSurfaceHoles(help.surface,surftmp,false);
        }
       }
      }
     }
     catch(Exception ex)
     {
      Logging.Log(this,ex.StackTrace,LoggingType.Error);
     }
    }
    ///根据测试结果判断是否执行重新构建
    return layerRoofmergegroupDatas2.Count>0;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return false;
   }
  }

  /// <summary>
  /// Queues cutSurface's solid, tagged with material 2, to be subtracted from ofSurface. There is
  /// one helper per target surface, matched by Equals, so repeated cuts accumulate on the same
  /// helper.
  /// </summary>
  private void AddHelper(CyRoofSurface ofSurface,CyRoofSurface cutSurface)
  {
   try
   {
    CyRoofStyle roof=cutSurface.Crease.ParentSection.ParentRoof;
    LayerRoofmergegroupHelper prunningHolder=null;
    foreach(LayerRoofmergegroupHelper helper in layerRoofmergegroupDatas2)
    {
     if(helper.surface.Equals(ofSurface))
     {
      prunningHolder=helper;
      break;
     }
    }

    if(prunningHolder==null)
    {
     prunningHolder=new LayerRoofmergegroupHelper(null,null,ofSurface);
     prunningHolder.diffSolids=new SolidCollList();
     layerRoofmergegroupDatas2.Add(prunningHolder);
    }
    Solid surfaceSolid=AECRoofElement.CreateRoofsurfaceInvertSolid(false,roof,cutSurface,2,-1);
    prunningHolder.diffSolids.Add(surfaceSolid);
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
   }
  }

  /// <summary>
  /// Finds the valley-type edges reached from the tested edge and from its neighbour edge. If their
  /// heights match within 0.002, each surface cuts the other. Otherwise the higher one is cut only
  /// when it lies below the top of the open-type edge on the lower side: child 5, parent 3 and an
  /// open edge from 3 to 6 give 5 &lt; 6, so the child is cut. Returns true whenever both edges are
  /// found.
  /// </summary>
  private Boolean TestNeighbourPair(TestNeighbourData data,out CyRoofEdge childEdge,out CyRoofEdge parentEdge)
  {
   childEdge=null;
   parentEdge=null;
   try
   {
    CyRoofEdge e2;
    childEdge=FindNeighbourTestEdge(data.edge,out e2);
    CyRoofEdge e1;
    parentEdge=FindNeighbourTestEdge(data.edge.Info.NeighbourEdge,out e1);
    if(childEdge==null||parentEdge==null)
    {
     return false;
    }
    CyRoofSurface childSurface=childEdge.Info.ParentSurface;
    CyRoofSurface parentSurface=parentEdge.Info.ParentSurface;
    if(Util.NearEqual(childEdge.z,parentEdge.z,0.002))
    {
     AddHelper(childSurface,parentSurface);
     AddHelper(parentSurface,childSurface);
    }
    else
    {
     if(childEdge.z>parentEdge.z)
     {
      if(e1!=null)
      {
       var parentEdgeToZ=Util.Max(e1.z,e1.P2.z);
       if(childEdge.z<parentEdgeToZ)
       {
        AddHelper(childSurface,parentSurface);
       }
      }
     }
     else
     {
      if(e2!=null)
      {
       var chidEdgeToZ=Util.Max(e2.z,e2.P2.z);
       if(parentEdge.z<chidEdgeToZ)
       {
        AddHelper(parentSurface,childSurface);
       }
      }
     }
    }
    return true;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return false;
   }
  }
  /// <summary>
  /// 通过第一个参数，寻找另一个edge
  /// </summary>
  /// <param name="edge"></param>
  private CyRoofEdge FindNeighbourTestEdge(CyRoofEdge edge,out CyRoofEdge neighbourEdge)
  {
   neighbourEdge=null;
   try
   {
    if(edge==null)
    {
     return null;
    }
    CyRoofEdge edge1=null;
    var info=edge.Info;
    var edgeEndPoint=edge.P2;
    CyRoofSurface roofsurfacedr1=info.ParentSurface;
    if(edgeEndPoint.z<edge.z)
    {
     neighbourEdge=roofsurfacedr1.FindEdge(edge,OpenEdgeTypeId,edgeEndPoint,EdgeSearchPrecision);
     if(neighbourEdge!=null)
     {
      edge1=roofsurfacedr1.FindEdge(neighbourEdge,ValleyEdgeTypeId,neighbourEdge.P2,EdgeSearchPrecision);
     }
     else
     {
      edge1=roofsurfacedr1.FindEdge(edge,ValleyEdgeTypeId,edge,EdgeSearchPrecision);
     }
    }
    else
    {
     neighbourEdge=roofsurfacedr1.FindEdge(edge,OpenEdgeTypeId,edge,EdgeSearchPrecision);
     if(neighbourEdge!=null)
     {
      edge1=roofsurfacedr1.FindEdge(neighbourEdge,ValleyEdgeTypeId,neighbourEdge,EdgeSearchPrecision);
     }
     else
     {
      edge1=roofsurfacedr1.FindEdge(edge,ValleyEdgeTypeId,edge,EdgeSearchPrecision);
     }
    }
    return edge1;
   }
   catch(Exception ex)
   {
    Logging.Log(this,ex.StackTrace,LoggingType.Error);
    return null;
   }
  }

  /// <summary>
  /// Arguments for ReplaceRoofInDocument; removeOldRoof defaults to false unless it is copied or
  /// set directly.
  /// </summary>
  public class DocumentReplaceParameter
  {
   public DocumentReplaceParameter()
   {
   }

   public DocumentReplaceParameter(DocumentReplaceParameter src)
   {
    oldRoof=src.oldRoof;
    newRoof=src.newRoof;
    computeSurfaces=src.computeSurfaces;
    removeOldRoof=src.removeOldRoof;
   }
   public DocumentReplaceParameter(BaseRoofShape oldRoof,BaseRoofShape newRoof,Boolean computeSurfaces)
   {
    this.oldRoof=oldRoof;
    this.newRoof=newRoof;
    this.computeSurfaces=computeSurfaces;
   }

   /// <summary>
   /// 需要被替换的
   /// </summary>
   public BaseRoofShape oldRoof;

   /// <summary>
   /// 需要替换的屋顶
   /// </summary>
   public BaseRoofShape newRoof;

   /// <summary>
   /// 替换中是否要要重新计算
   /// </summary>
   public Boolean computeSurfaces;

   /// <summary>
   /// 在文档中将oldRoof移除
   /// </summary>
   public Boolean removeOldRoof;

  }

  /// <summary>
  /// Pairs a candidate edge with a flag so that each neighbour pair is processed only once.
  /// </summary>
  private class TestNeighbourData
  {
   public TestNeighbourData(CyRoofEdge e)
   {
    edge=e;
   }

   public CyRoofEdge edge;
   public Boolean isTested;
  }
 }
}
