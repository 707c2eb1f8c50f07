using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Torvolio.CyGUI;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Converter;
using Torvolio.PrilaZo.IO;
using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;

namespace TorvolioObjectScaling {
  internal partial class SceneExporter {
    /// <summary>
    /// The texture files of the settings' base directory (and its sub directories when
    /// IncludeSubDirs is set): every file a texture loader is registered for.
    /// </summary>
    private static ArrayList GetFilelist(ConversionSettings set) {
      ArrayList fileList = new ArrayList();
      if (string.IsNullOrEmpty(set.BaseDirectory) || !Directory.Exists(set.BaseDirectory))
        return fileList;
      SearchOption option = set.IncludeSubDirs ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
      foreach (string file in Directory.GetFiles(set.BaseDirectory, "*", option)) {
        if (IOManager.IORegistry[CyFileType.Texture].FindLoaderByExtension(file) != null)
          fileList.Add(file);
      }
      fileList.Sort(StringComparer.OrdinalIgnoreCase);
      return fileList;
    }

    /// <summary>
    /// Writes one material file (.mat) per texture in the list, named after the texture, flat in
    /// CurrentDirectory or mirroring the folders below BaseDirectory. A given material file is
    /// the template of every new material; with UseNormalMap the texture is its normal map too.
    /// An existing material file is kept, replaced or asked about as FileHandle says.
    /// </summary>
    internal void ExportMaterials(MatSettings set) {
      ArrayList fileList = GetFilelist(set);
      _cancel = false;
      IMaterial template = File.Exists(set.MaterialFile) ? SceneManager.LoadMaterial(set.MaterialFile) : null;

      CyProgressDialog progDlg = new CyProgressDialog();
      progDlg.OverallMaximum = fileList.Count;
      progDlg.ShowBothBars = false;
      progDlg.SetCancelButtonVisible();
      progDlg.CancelClicked += new EventHandler(progDlg_CancelClicked);
      progDlg.Show();

      string baseDir = set.BaseDirectory.TrimEnd('\\', '/');
      for (int i = 0; i < fileList.Count; i++) {
        string s = (string)fileList[i];
        progDlg.OverallText = String.Format(ResourceHelper.GetString("strCopyingFiles"), i + 1, fileList.Count);
        progDlg.SubText = s;

        string targetDir = set.CurrentDirectory;
        if (set.IncludeSubDirs)
          targetDir = Path.Combine(set.CurrentDirectory, Path.GetDirectoryName(s).Substring(baseDir.Length).TrimStart('\\', '/'));
        if (!Directory.Exists(targetDir))
          Directory.CreateDirectory(targetDir);
        string fileName = Path.Combine(targetDir, Path.GetFileNameWithoutExtension(s) + ".mat");

        bool write = !File.Exists(fileName) || set.FileHandle == FileHandling.Replace
          || (set.FileHandle == FileHandling.Ask && MessageBox.Show(ResourceHelper.GetString("msgOverWriteFile").Replace("%s", fileName),
                ResourceHelper.GetString("strOverWriteFileTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes);
        if (write) {
          IMaterial mat = template != null ? template.Clone(true) : SceneManager.CreateBaseMaterial();
          mat.Name = Path.GetFileNameWithoutExtension(s);
          mat.BaseTexture = SceneManager.LoadTexture(s);
          if (set.UseNormalMap)
            mat.NormalMap = SceneManager.LoadTexture(s);
          SceneManager.WriteMaterial(mat, fileName);
        }
        progDlg.OverallValue++;
        progDlg.BringToFront();
        if (_cancel)
          break;
      }
      progDlg.Close();
    }
  }
}
