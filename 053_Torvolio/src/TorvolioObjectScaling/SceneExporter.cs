/*
 * Turns each image in a file list into a textured 3D plane, or a box-shaped slab when a depth is
 * set, and writes it as a .cyg scene file while showing a cancellable progress dialog.
 * ExportScenes reads each image's aspect ratio, CreatePlaneY builds a group of geometry nodes, and
 * ConstEditor adds one textured quad per call. Output goes either flat into the current directory
 * or into a mirror of the image's subfolder below the base directory.
 */
using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using System;
using System.Collections;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyCore.Graphics3D;

using Torvolio.Preview;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling {
 internal partial class SceneExporter {
    /// <summary>
    /// Set by the progress dialog's cancel button and checked once per file.
    /// </summary>
    bool _cancel;
    internal void ExportScenes(ObjSettings set) {
      ArrayList fileList = GetFilelist(set);
      _cancel = false;

      CyProgressDialog progDlg = new CyProgressDialog();
      progDlg.OverallMaximum = fileList.Count;
      progDlg.ShowBothBars = false;
      progDlg.SetCancelButtonVisible();
      progDlg.CancelClicked += new EventHandler(progDlg_CancelClicked);
      progDlg.Show();

      // Trailing backslashes are trimmed so that the base directory matches, in the replace below,
      // the folder text from GetDirectoryName, which has none.
      if (set.CurrentDirectory.EndsWith("\\"))
        set.CurrentDirectory = set.CurrentDirectory.Remove(set.CurrentDirectory.Length - 1, 1);
      if (set.BaseDirectory.EndsWith("\\"))
        set.BaseDirectory = set.BaseDirectory.Remove(set.BaseDirectory.Length - 1, 1);

      for (int i = 0; i < fileList.Count; i++) {
        string s = (string)fileList[i];
        System.Drawing.Image img = System.Drawing.Image.FromFile(s);

        // Example: an 800 x 600 image gives aRatio 1.333.
        double aRatio = (double) img.Width / img.Height;
        // The image is disposed right after reading its size, which releases the file lock
        // Image.FromFile holds.
        img.Dispose();
        String sMaterialName = System.IO.Path.GetFileNameWithoutExtension(s);

        progDlg.OverallText = String.Format(ResourceHelper.GetString("strCopyingFiles"),i+1,fileList.Count);
        progDlg.SubText = s;

        ISceneNode objRoot = CreatePlaneY(set, aRatio, s, sMaterialName);
        String sFileName;
        if (!set.IncludeSubDirs) {
          sFileName = System.IO.Path.Combine(set.CurrentDirectory, System.IO.Path.GetFileNameWithoutExtension(s));
        } else {
          String sFt = System.IO.Path.GetDirectoryName(s);
          // Both paths are lowercased before the replace. Example: base C:\Pics, current D:\Out
          // and image C:\Pics\a\b.png give sFt d:\out\a. Because sFt is rooted, Path.Combine
          // returns it unchanged, and the file becomes d:\out\a\b.cyg.
          sFt = sFt.ToLower().Replace(set.BaseDirectory.ToLower(), set.CurrentDirectory.ToLower());
          if (!System.IO.Directory.Exists(sFt)) {
            System.IO.Directory.CreateDirectory(sFt);
          }
          sFileName = System.IO.Path.Combine(System.IO.Path.Combine(set.CurrentDirectory, sFt), System.IO.Path.GetFileNameWithoutExtension(s));
        }
        sFileName += ".cyg";
        SceneManager.WriteSceneNode(objRoot, sFileName);

        // The node is disposed after writing, so each file's geometry lives only for its own
        // iteration.
        SceneManager.DisposeSceneNode(objRoot);
        progDlg.OverallValue++;

        // Cancel is checked after the current file is written, so a cancel stops after that file.
        progDlg.BringToFront();
        // _cancel is reset at the start of each call, so a cancel only affects the current export.
        if (_cancel)
          break;
      }
      progDlg.Close();
    }
    // ********************************************************************
    private void progDlg_CancelClicked(object sender, EventArgs e) {
      _cancel = true;
    }

    // ********************************************************************
    private static Torvolio.CyVisu.Public.ISceneNode CreatePlaneY(ObjSettings set, double aRatio, String tFile, String mName) {
      Torvolio.CyMath.Vector3 vC = new Vector3();
      Torvolio.CyVisu.Public.IGeometryNode[] pGeoN = new IGeometryNode[6];

      Torvolio.CyVisu.Public.IGroupNode obj = SceneManager.CreateGroupNode();
      obj.Name = mName;

      // creating
      for (int i = 0; i < pGeoN.Length; i++) {
        pGeoN[i] = SceneManager.CreateGeometryNode();
      }

      // With UseAspectRatio, the width follows the image: Height 3 and aRatio 1.333 give w 4.
      // Otherwise Width is used as it is.
      double w = set.UseAspectRatio ? set.Height * aRatio : set.Width;

      // b--------a
      // |        |
      // |        |------> x
      // |        |
      // c--------d
      //     |
      //     |
      //     |-->  z
      //
      pGeoN[0] = ConstEditor(pGeoN[0], new Vector3(vC.x + w, vC.y, vC.z), -w, 0, set.Height, tFile, mName);
      // The front face lies in the plane y = vC.y. It starts at vC.x + w with width -w, so its
      // corners span x from vC.x to vC.x + w and z up to Height.
      pGeoN[0].Parent = obj;

      // Depth 0 gives a single face, made two-sided when BothSided is set. Otherwise a back face
      // is added at y + Depth, showing the image only when BothSided is set. The four rim faces
      // are then appended to the one node pGeoN[2]: bottom, top, and the two sides at x = vC.x and
      // x = vC.x + w.
      if (set.Depth == 0) {
        if (set.BothSided)
          pGeoN[0].Material.TwoSided = true;
      } else {
        Vector3 vMc = new Vector3(vC.x, vC.y + set.Depth, vC.z);
        String mName1 = "";
        if (set.BothSided) mName1 = tFile;
        pGeoN[1] = ConstEditor(pGeoN[1], vMc, w, 0, set.Height, mName1, mName);
        pGeoN[1].Parent = obj;

        pGeoN[2] = ConstEditor(pGeoN[2], vC, w, set.Depth, 0, "", mName);
        vMc = new Vector3(vC.x + w, vC.y, vC.z + set.Height);
        pGeoN[2] = ConstEditor(pGeoN[2], vMc, -w, set.Depth, 0, "", mName);
        vMc = new Vector3(vC.x, vC.y, vC.z + set.Height);
        pGeoN[2] = ConstEditor(pGeoN[2], vMc, 0, set.Depth, -set.Height, "", mName);
        vMc = new Vector3(vC.x + w, vC.y, vC.z);
        pGeoN[2] = ConstEditor(pGeoN[2], vMc, 0, set.Depth, set.Height, "", mName);

        pGeoN[2].Parent = obj;
      }
      return (obj);
    }

    // ********************************************************************
    private static IGeometryNode ConstEditor(IGeometryNode pGeo, Vector3 vC,
      double width, double depth, double height, String tFile, String mName) {
      // ConstEditor adds one quad whose plane depends on which extent is zero. Width 0 gives a
      // face in the y-z plane, depth 0 a face in the x-z plane, and otherwise the face lies in the
      // x-y plane, where height is not used. Each call also gives the node a new base material
      // textured from tFile.
      if (width == 0) {
        // Rim faces take their texture coordinates straight from the depth and height values, not
        // from the 0..1 range.
        pGeo.AddVertex(vC.x, vC.y + depth, vC.z, depth, 0);
        pGeo.AddVertex(vC.x, vC.y + depth, vC.z + height, depth, height);
        pGeo.AddVertex(vC.x, vC.y, vC.z + height, 0, height);
        pGeo.AddVertex(vC.x, vC.y, vC.z, 0, 0);
      } else if (depth == 0) {
        // The x-z face maps texture coordinates in 0..1 with u reversed; for example, corner (x, z
        // + height) gets (1, 0), and corner (x + width, z) gets (0, 1).
        pGeo.AddVertex(vC.x, vC.y, vC.z + height, 1, 0);
        pGeo.AddVertex(vC.x + width, vC.y, vC.z + height, 0, 0);
        pGeo.AddVertex(vC.x + width, vC.y, vC.z, 0, 1);
        pGeo.AddVertex(vC.x, vC.y, vC.z, 1, 1);
      } else {
        pGeo.AddVertex(vC.x, vC.y + depth, vC.z, 0, depth);
        pGeo.AddVertex(vC.x + width, vC.y + depth, vC.z, width, depth);
        pGeo.AddVertex(vC.x + width, vC.y, vC.z, width, 0);
        pGeo.AddVertex(vC.x, vC.y, vC.z, 0, 0);
      }
      pGeo.Name = mName;
      pGeo.Material = SceneManager.CreateBaseMaterial();
      pGeo.AddFace();
      pGeo.Material.BaseTexture = SceneManager.LoadTexture(tFile);
      return pGeo;
    }
  }
}
