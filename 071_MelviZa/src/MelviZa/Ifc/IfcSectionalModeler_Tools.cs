/*
 * Holds the shared plumbing behind interactive section placement, plus a stream decoder.
 * ResourceDecoder turns an embedded stream into a byte array: it strips a short header, then may
 * DES-decrypt and may inflate the rest, using static buffers shared between calls. ToolManager
 * subscribes to the model's mouse and key events and forwards each one to the last tool in its
 * list, so a ToolBase subclass only overrides the handlers it needs. SectionElementTool is a
 * two-click tool: the first click fixes a drag plane, mouse moves then show a translucent preview,
 * and the second click creates a section element. Listeners of ElementCreated must set Result to
 * OK to keep the new element.
 */
using System.Drawing;
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Reflection;
using System.Windows.Forms;

using devDept.Eyeshot;
using devDept.Eyeshot.Control;
using devDept.Eyeshot.Entities;
using devDept.Geometry;

using CyMath = Brivelin.CyMath;

namespace MelviZa.Ifc {
  /// <summary>
  /// Decode writes into the two static MemoryStreams, so two decodes running at the same time would
  /// mix their output; ReadLocked takes syncRoot to prevent that.
  /// </summary>
  class ResourceDecoder {
    static readonly object syncRoot;
    static readonly MemoryStream decryptBuffer;
    static readonly MemoryStream inflateBuffer;
    static ResourceDecoder() {
      decryptBuffer=new MemoryStream(0);
      inflateBuffer=new MemoryStream(0);
      syncRoot=new object();
    }
    /// <summary>
    /// Returns the assembly's public key token as eight bytes in the order they appear in its
    /// display name. It returns null when the name has no token in either letter case, when the
    /// token reads null, or when parsing throws.
    /// </summary>
    static byte[] GetPublicKeyToken(Assembly assembly) {
      try {
        string fullName=assembly.FullName;
        int index=fullName.IndexOf("PublicKeyToken=");
        if(index<0) {
          index=fullName.IndexOf("publickeytoken=");
        }
        if(index<0) {
          return(null);
        }
        // 15 is the length of "PublicKeyToken=", so index now points at the token's first hex
        // digit.
        index+=15;
        // An unsigned assembly shows "PublicKeyToken=null", which this check recognises by its
        // leading n.
        if(fullName[index]=='n'||fullName[index]=='N') {
          return(null);
        }
        string tokenText=fullName.Substring(index, 16);
        long token=long.Parse(tokenText, System.Globalization.NumberStyles.HexNumber);
        byte[] tokenBytes=BitConverter.GetBytes(token);
        // On little-endian hosts BitConverter emits the low byte first, so the reverse restores
        // text order: the token 0123456789abcdef becomes 01 23 45 67 89 AB CD EF.
        Array.Reverse(tokenBytes);
        return(tokenBytes);
      } catch {
      }
      return(null);
    }
    internal static byte[] ReadLocked(Stream stream) {
      byte[] result=null;
      lock(syncRoot) {
        result=ResourceDecoder.Decode(97L, stream);
      }
      return(result);
    }
    /// <summary>
    /// If the host refuses the lock with HostProtectionException, this decodes without it and so
    /// loses the protection for the shared buffers.
    /// </summary>
    internal static byte[] Read(long marker, Stream stream) {
      try {
        return(ResourceDecoder.ReadLocked(stream));
      } catch(System.Security.HostProtectionException) {
        return(ResourceDecoder.Decode(97L, stream));
      }
    }
    /// <summary>
    /// The stream starts with three ignored bytes and then one flag byte, which is inverted. Bit 1
    /// of the inverted byte selects DES with an 8-byte IV and an 8-byte key read next, and bit 3
    /// selects deflate. For example, 0xF5 inverts to 0x0A, so the data is decrypted and then
    /// inflated. With neither bit set, the remaining bytes come back unchanged.
    /// </summary>
    internal static byte[] Decode(long marker, Stream stream) {
      Stream source=stream;
      MemoryStream result=null;
      int index;
      // Runs for index 1, 2 and 3, which skips exactly three header bytes.
      for(index=1; index<4; index++) {
        stream.ReadByte();
      }
      // ReadByte returns -1 at end of stream, which casts to 0xFFFF and inverts to 0, so a stream
      // that is too short takes the plain path.
      ushort flags=(ushort)stream.ReadByte();
      flags=(ushort)~flags;
      if((flags&(1<<1))!=0) {
        DESCryptoServiceProvider des=new DESCryptoServiceProvider();
        byte[] iv=new byte[8];
        stream.Read(iv, 0, 8);
        des.IV=iv;
        byte[] key=new byte[8];
        stream.Read(key, 0, 8);
        bool emptyKey=true;
        foreach(byte b in key) {
          if(b!=0) {
            emptyKey=false;
            break;
          }
        }
        if(emptyKey==true) 
          key=ResourceDecoder.GetPublicKeyToken(Assembly.GetExecutingAssembly());
        des.Key=key;
        ResourceDecoder.decryptBuffer.Position=0L;
        ICryptoTransform decryptor=des.CreateDecryptor();
        int inputSize=decryptor.InputBlockSize;
        byte[] outputBlock=new byte[decryptor.OutputBlockSize];
        byte[] inputBlock=new byte[decryptor.InputBlockSize];
        // Full blocks are transformed only while more than one block remains, so that
        // TransformFinalBlock receives the last block and can remove the padding.
        index=(int)stream.Position;
        int written;
        // Example: with 24 bytes left after the key, the loop transforms two 8-byte blocks and the
        // final 8 bytes go to TransformFinalBlock.
        while(index+inputSize<stream.Length) {
          stream.Read(inputBlock, 0, inputSize);
          written=decryptor.TransformBlock(inputBlock, 0, inputSize, outputBlock, 0);
          ResourceDecoder.decryptBuffer.Write(outputBlock, 0, written);
          index+=inputSize;
        }
        stream.Read(inputBlock, 0, (int)(stream.Length-index));
        byte[] finalBlock=decryptor.TransformFinalBlock(inputBlock, 0, (int)(stream.Length-index));
        ResourceDecoder.decryptBuffer.Write(finalBlock, 0, finalBlock.Length);
        // Redirects the inflate stage to read the decrypted bytes instead of the raw stream.
        source=ResourceDecoder.decryptBuffer;
        source.Position=0L;
        result=ResourceDecoder.decryptBuffer;
      }
      int read;
      if((flags&(1<<3))!=0) {
        ResourceDecoder.inflateBuffer.Position=0L;
        System.IO.Compression.DeflateStream inflater=new System.IO.Compression.DeflateStream(source, System.IO.Compression.CompressionMode.Decompress);
        int bufferSize=1000;
        byte[] buffer=new byte[bufferSize];
        // Reads in 1000-byte chunks and stops after the first read that returns fewer than 1000
        // bytes.
        do {
          read=inflater.Read(buffer, 0, bufferSize);
          if(read>0) {
            ResourceDecoder.inflateBuffer.Write(buffer, 0, read);
          }
        } while(read >= bufferSize);
        result=ResourceDecoder.inflateBuffer;
      }
      // result is set whenever either stage ran, and ToArray copies the buffer so the caller gets
      // its own array.
      if(result!=null) {
        return(result.ToArray());
      }
      // Neither flag is set, so every byte after the four header bytes is returned as is.
      byte[] plain=new byte[stream.Length-stream.Position];
      read=stream.Read(plain, 0, plain.Length);
      return(plain);
    }
  }
}
namespace MelviZa.Ifc {
  /// <summary>
  /// state is None until the first click and Frame afterwards. It never goes back to None, so each
  /// later click places another element on the same drag plane.
  /// </summary>
  class SectionElementTool : ToolBase {
    /// <summary>
    /// Surface keeps the plane frame as it is, Rotated turns it 90 degrees about the plane normal,
    /// and Edge aligns it with an edge that IfcFindEdge finds near the cursor.
    /// </summary>
    public enum PlacementMode {
      Surface=0,
      Rotated=1,
      Edge=2,
    }
    enum ToolState {
      None=0,
      Frame=1,
    }
    ToolState state = ToolState.None;

    IfcModel workspace;
    IfcSectionalModeler sectmodeler;
    Plane dragPlane;
    IfcModel.TriangleUnderCursor tris;
    PlacementMode element;
    /// <summary>
    /// A one-element array that holds the current preview mesh; it is null until the first preview
    /// is built.
    /// </summary>
    Mesh[] highlightedFaceVis;
    /// <summary>
    /// Factor from model units to meters, so 1/conversionF turns meter constants into model units.
    /// In a millimetre model the factor is 0.001 and 0.75 m becomes 750.
    /// </summary>
    double conversionF;

    public SectionElementTool (ToolManager manager, PlacementMode mode):base(manager) {
      conversionF = 1;
      state = ToolState.None;
      element = mode;
      workspace = manager.Model;
      sectmodeler = new IfcSectionalModeler(workspace);
    }

    public override void Activate() {
      base.Activate();

      workspace.ActionMode = actionType.SelectVisibleByPickDynamic;
      workspace.AssemblySelectionMode = Workspace.assemblySelectionType.Leaf;
      dragPlane = Plane.XY;

      conversionF = devDept.Geometry.Utility.GetLinearUnitsConversionFactor(workspace.CurrentBlock.Units, linearUnitsType.Meters);
    }
    /// <summary>
    /// Rebuilds the preview mesh in the given plane on every call and removes the previous mesh
    /// from TempEntities first, so that UpdatePreview can add the new one.
    /// </summary>
    void CreatePreview(Plane plane) {
      if(highlightedFaceVis!=null)
        workspace.TempEntities.Remove(highlightedFaceVis[0]);

      double convf = 1 / conversionF;

      double lenx = 0.75 * convf;
      double dh = 0.1 * convf;
      double coff = 0.10 * convf;

      highlightedFaceVis=new Mesh[1];
      highlightedFaceVis[0]=sectmodeler.L(lenx, dh, coff, 2 * dh, plane);
      highlightedFaceVis[0].Regen(0.1);
      highlightedFaceVis[0].Color=Color.FromArgb(100, Color.Red);
    }
    /// <summary>
    /// A null transformation clears all temp entities. Otherwise the freshly built mesh is moved
    /// into place, and it is added only when TempEntities is empty.
    /// </summary>
    void UpdatePreview(Transformation t) {
      if(t==null) {
        workspace.TempEntities.Clear();
        workspace.Invalidate();
        return;
      }
      // The mesh is rebuilt in XY before each call, so this transformation does not stack on
      // earlier ones.
      highlightedFaceVis[0].TransformBy(t);
      if(workspace.TempEntities.Count<1) {
        workspace.TempEntities.Add(highlightedFaceVis[0]);
        workspace.TempEntities.UpdateBoundingBox();
      }
      workspace.Invalidate();
    }
    public override void Deactivate() {
      base.Deactivate();

      UpdatePreview(null);

      workspace.ActionMode=actionType.None;
      workspace.Entities.ClearSelection();
      workspace.Invalidate();
    }
    /// <summary>
    /// Projects the cursor onto dragPlane and builds a frame with its origin there and its Z axis
    /// along the plane normal, then applies the mode's rotation. It returns null when the cursor
    /// has no world point, or in Edge mode when a triangle was picked but no edge is found.
    /// </summary>
    Transformation GetTransformation(MouseEventArgs e) {

      Point3D wPoint = workspace.ActiveViewport.ScreenToWorld(e.Location);
      if(wPoint!=null) {
        double dist = dragPlane.DistanceTo(wPoint);
        // Moves the picked point back along the plane normal by its distance so that the frame
        // origin lies on the drag plane.
        Point3D p = wPoint+dragPlane.AxisZ*-dist;
        Plane toPlane = dragPlane;
        CyMath.Vector3 v = new CyMath.Vector3(toPlane.AxisZ.X, toPlane.AxisZ.Y, toPlane.AxisZ.Z);
        // fromMat maps world coordinates into the plane's local frame, and toMat maps back from
        // local to world.
        CyMath.Matrix34 fromMat = (new CyMath.PlanePN(new CyMath.Vector3(p.X, p.Y, p.Z), v)).CreateInverseMatrix();
        CyMath.Matrix34 toMat = CyMath.Matrix34.Invert(fromMat);

        if(element==PlacementMode.Edge) {
          if(tris!=null) {
            double convf = 1 / conversionF;
            Segment3D edge = workspace.IfcFindEdge(tris, e, 0.1 * convf);
            if(edge!=null) {
              CyMath.Vector3 m0 = fromMat.MultPoint(new CyMath.Vector3(edge.P0.X, edge.P0.Y, edge.P0.Z));
              CyMath.Vector2 vec = new CyMath.Vector2(fromMat.MultPoint(new CyMath.Vector3(edge.P1.X, edge.P1.Y, edge.P1.Z))-m0);
              // Rotates only for edges longer than 0.01 m in model units that are not already
              // along local X. An edge with local direction (1,1) gives Atan2 of 45 degrees and
              // therefore a rotation of -45 degrees.
              if(vec.Length>0.01*convf && Math.Abs(vec.y*convf)>1e-3)
                toMat=CyMath.Matrix34.RotationZ(-Math.Atan2(vec.y, vec.x))*toMat;
              // If the frame's local Y axis points to negative world Z, a half turn about X flips
              // it upward.
              if(toMat.MultNormalNotNormalize(new CyMath.Vector3(0, 1, 0)).z<-1e-4)
                toMat=CyMath.Matrix34.RotationX(Math.PI)*toMat;
            } else
              return(null);
          }
        } else if(element==PlacementMode.Rotated) {
          toMat=CyMath.Matrix34.RotationZ(Math.PI/2)*toMat;
        }
        CyMath.Matrix4 m = new CyMath.Matrix4(toMat);
        Transformation ret = new Transformation();
        // Copies the matrix transposed, with row i and column j going to [j, i], into the
        // Transformation.
        for(int i=0; i<4; i++)
          for(int j=0; j<4; j++)
            ret.Matrix[j, i]=m[i, j];
        return(ret);
      }
      return(null);
    }

    /// <summary>
    /// Before the first click this only highlights the component under the mouse. Exceptions are
    /// swallowed so that base.OnMouseMove still runs.
    /// </summary>
    public override void OnMouseMove(object sender, MouseEventArgs e) {
      try {
        if(state==ToolState.None) {
          workspace.IfcShowComponentUnderMouse(e);
        } else if(state==ToolState.Frame) {
          Transformation ct = GetTransformation(e);
          if(ct!=null) {
            CreatePreview(Plane.XY);
            UpdatePreview(ct);
          } else {
            UpdatePreview(null);
          }
        }
      } catch {
      } 
      base.OnMouseMove(sender, e);
    }
    /// <summary>
    /// The first click only records the drag plane and the picked triangle; creation happens on the
    /// next click in Frame state.
    /// </summary>
    public override void OnMouseClick(object sender, MouseEventArgs e) {
      base.OnMouseClick(sender, e);
      try {
        if(state==ToolState.None) {
          state=ToolState.Frame;
          workspace.ActionMode=actionType.None;
          IfcModel.TriangleUnderCursor tempTris = workspace.IfcFindTriangleUnderCursor(e);
          if(tempTris!=null) {
            // The plane passes through the hit point and is perpendicular to the triangle's
            // normal.
            dragPlane=new Plane(tempTris.InterPoint, tempTris.InterTriangle.Normal);
          } else {
            // With nothing under the cursor, the world XY plane through the origin is used.
            dragPlane=new Plane(new Point3D(), new Vector3D(0, 0, 1));
          }
          tris=tempTris;
        } else if(state==ToolState.Frame) {
          Transformation t = GetTransformation(e);
          if(t!=null) {
            const double fx = 2.0;
            const double ffh = 0.1;
            const double ffa = ffh*2;
            // Fixed default section: 1 m legs, 0.2 thickness and sh values of 0.5, given in
            // meters; the modeler scales section properties into model units itself.
            IfcSectionalProperties sprops = new IfcSectionalProperties(fx/2, fx/2, fx/2, fx/2, ffa, fx/4, fx/4);
            // CreateSectionElement can return null, and then nothing else happens.
            Entity fr= sectmodeler.CreateSectionElement(sprops, t);
            if(fr!=null) {
              workspace.Layers.TurnOn(fr.LayerName);

              workspace.Invalidate();

              workspace.StartWork(new IfcUpdateTree());

              UpdatePreview(null);

              // The new element is removed again by selecting only it and deleting the selection,
              // unless a handler sets Result to OK.
              ToolManager.ElementEventArgs args = new ToolManager.ElementEventArgs { EntityObject = fr, Result = DialogResult.None, Tool = this };
              manager.RaiseElementCreated(args);
              if(args.Result!=DialogResult.OK) {
                workspace.Entities.ClearSelection();
                fr.Selected=true;
                workspace.Entities.DeleteSelected();
                workspace.Entities.ClearSelection();
                workspace.StartWork(new IfcUpdateTree());
              }
            }
          }
        }
      }
      catch(Exception) {
      }
    }
  }
}
namespace MelviZa.Ifc {
  /// <summary>
  /// The event handlers do nothing by default. Construction clears the context menu, and both
  /// Activate and Deactivate reset SelectOnlySectionElements to false.
  /// </summary>
  class ToolBase {
    protected ToolManager manager;
    public ToolBase(ToolManager manager) {
      this.manager=manager;
      this.manager.ContextMenuStrip=null;
    }
    public virtual void Deactivate() {
      manager.Model.ContextMenuStrip=null;
      manager.Model.SelectOnlySectionElements=false;
    }
    public virtual void Activate() {
      manager.Model.SelectOnlySectionElements=false;
    }
    public virtual void OnMouseUp(object sender, MouseEventArgs e) { }
    public virtual void OnMouseDoubleClick(object sender, MouseEventArgs e) { }
    public virtual void OnMouseClick(object sender, MouseEventArgs e) { }
    public virtual void OnMouseMove(object sender, MouseEventArgs e) { }
    public virtual void OnMouseDown(object sender, MouseEventArgs e) { }
    public virtual void OnKeyUp(object sender, KeyEventArgs e) { }
    public virtual void OnKeyPress(object sender, KeyPressEventArgs e) { }
    public virtual void OnKeyDown(object sender, KeyEventArgs e) { }
    /// <summary>
    /// SetTool(null) deactivates and drops every tool, this one included.
    /// </summary>
    protected void Finish() {
      manager.SetTool(null);
    }
  }
}
namespace MelviZa.Ifc {
  /// <summary>
  /// tools works as a stack: ActiveTool is its last item, and only that tool receives forwarded
  /// events.
  /// </summary>
  internal class ToolManager {
    IfcModel model;
    List<ToolBase> tools;
    /// <summary>
    /// Handlers accept a created element by setting Result to DialogResult.OK, which
    /// SectionElementTool checks after raising the event.
    /// </summary>
    public class ElementEventArgs : System.EventArgs {
      object entityObject;
      DialogResult result;
      ToolBase tool;
      public ElementEventArgs() { }
      public object EntityObject {
        get { return (entityObject); }
        set { entityObject=value; }
      }
      public DialogResult Result {
        get { return (result); }
        set { result=value; }
      }
      public ToolBase Tool {
        get { return (tool); }
        set { tool=value; }
      }
    }
    public ToolManager(IfcModel model) {
      tools=new List<ToolBase>();
      this.model=model;
      this.model.MouseDown+=new MouseEventHandler(OnMouseDown);
      this.model.MouseMove+=new MouseEventHandler(OnMouseMove);
      this.model.MouseClick+=new MouseEventHandler(OnMouseClick);
      this.model.MouseDoubleClick+=new MouseEventHandler(OnMouseDoubleClick);
      this.model.MouseUp+=new MouseEventHandler(OnMouseUp);
      this.model.KeyDown+=new KeyEventHandler(OnKeyDown);
      this.model.KeyPress+=new KeyPressEventHandler(OnKeyPress);
      this.model.KeyUp+=new KeyEventHandler(OnKeyUp);
    }
    internal ContextMenuStrip ContextMenuStrip {
      get { return (model.ContextMenuStrip); }
      set { model.ContextMenuStrip=value; }
    }
    public event EventHandler<EventArgs> ToolChanged;
    public event EventHandler<ElementEventArgs> ElementCreated;

    void OnKeyUp(object sender, KeyEventArgs e) {
      if(ActiveTool!=null)
        ActiveTool.OnKeyUp(sender, e);
    }
    void OnKeyPress(object sender, KeyPressEventArgs e) {
      if(ActiveTool!=null)
        ActiveTool.OnKeyPress(sender, e);
    }
    /// <summary>
    /// Escape is not forwarded; it removes the top tool. The tool beneath then becomes active
    /// without its Activate being called.
    /// </summary>
    void OnKeyDown(object sender, KeyEventArgs e) {
      if(e.KeyCode==Keys.Escape) {
        if(ActiveTool!=null) 
          RemoveTool(ActiveTool);
      } else  if(ActiveTool!=null) 
        ActiveTool.OnKeyDown(sender, e);
    }
    void OnMouseUp(object sender, MouseEventArgs e) {
      if(ActiveTool!=null) {
        ActiveTool.OnMouseUp(sender, e);
      }
    }
    void OnMouseDoubleClick(object sender, MouseEventArgs e) {
      if(ActiveTool!=null)
        ActiveTool.OnMouseDoubleClick(sender, e);
    }
    void OnMouseClick(object sender, MouseEventArgs e) {
      if(ActiveTool!=null) 
        ActiveTool.OnMouseClick(sender, e);
    }
    void OnMouseMove(object sender, MouseEventArgs e) {
      if(ActiveTool!=null) {
        ActiveTool.OnMouseMove(sender, e);
      }
    }
    void OnMouseDown(object sender, MouseEventArgs e) {
      if(ActiveTool!=null) {
        ActiveTool.OnMouseDown(sender, e);
      }
    }

    public IfcModel Model {
      get { return model; }
    }
    /// <summary>
    /// Deactivates every stacked tool and empties the stack, then activates and pushes the new tool
    /// and raises ToolChanged. Passing null raises nothing.
    /// </summary>
    public void SetTool(ToolBase tool) {
      foreach(ToolBase current in tools) {
        current.Deactivate();
      }
      tools.Clear();
      if(tool!=null) {
        tool.Activate();
        tools.Add(tool);
        if(ToolChanged!=null)
          ToolChanged(tool, new EventArgs());
      }
    }
    /// <summary>
    /// Adds the tool on top without activating it or deactivating the current one.
    /// </summary>
    internal void PushTool(ToolBase tool) {
      if(tool!=null)
        tools.Add(tool);
    }
    /// <summary>
    /// A tool that is not in the stack is ignored.
    /// </summary>
    internal void RemoveTool(ToolBase tool) {
      if(!tools.Contains(tool))
        return;
      tool.Deactivate();
      tools.Remove(tool);
    }
    public ToolBase ActiveTool {
      get {
        if(tools.Count<1)
          return(null);
        return(tools[tools.Count-1]);
      }
    }
    public void RaiseElementCreated(ElementEventArgs args) {
      if(ElementCreated!=null)
        ElementCreated(this, args);
    }
  }
}
