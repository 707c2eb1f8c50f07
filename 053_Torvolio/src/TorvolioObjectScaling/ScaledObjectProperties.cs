/*
 * Presents a loaded 3D object's size, placement, attached document and maker details as editable
 * property-grid entries, and applies each edit to the live preview object. The constructor reads
 * the current object's world extents and its info and PDF chunks, then registers one property
 * definition per entry. OnGetValue and OnSetValue map property keys to fields, to settings or to
 * the scaling properties. Scaling goes through ObjectHeight, ObjectWidth and ObjectDepth, which
 * change the object's transform and keep the three sizes and scale factors in step. ApplySettings
 * writes placement and chunks back to the node after each edit, and ApplyAndSave adjusts materials
 * and writes the file.
 */
using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Converter;
using Torvolio.Preview;
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Windows.Forms;

namespace TorvolioObjectScaling
{
	internal class ScaledObjectProperties : PropertyContainer
	{
		public event ScaledObjectProperties.ObjectChangedHandler ObjectChanged;

		public event ScaledObjectProperties.ObjectChangedHandler ObjectNameChanged;

		public ScaledObjectProperties(TorvolioPreview prev, string fileName)
		{
			// The preview and settings are stored before the null checks, so an instance without a
			// current object still has both but registers no properties.
			this.preview = prev;
			this.settings = new ConverterSettings(false);
			if (prev == null)
			{
				return;
			}
			if (prev.CurrentObject == null)
			{
				return;
			}
			Vector3 worldExtends = prev.CurrentObject.GetWorldExtends();
			this.objectName = prev.CurrentObject.Name;
			this.decimals = 4;
			// The extents are fetched twice: initialExtents is the target ResetScale returns to,
			// while extents is the base for percentages and settings-driven rescaling.
			this.initialExtents = (Vector3)prev.CurrentObject.GetWorldExtends().Clone();
			// The world Z axis maps to height and Y to depth, each rounded to four decimals.
			this.height = Util.Round(worldExtends.z, this.decimals);
			this.width = Util.Round(worldExtends.x, this.decimals);
			this.depth = Util.Round(worldExtends.y, this.decimals);
			this.extents = prev.CurrentObject.GetWorldExtends();
			// FileInfo.Length throws if the file does not exist, so fileName must name an existing
			// file.
			FileInfo fileInfo = new FileInfo(fileName);
			this.fileSize = fileInfo.Length;
			this.filePath = fileName;
			this.settings.DropMode = prev.CurrentObject.DropMode;
			// Placement height is kept relative to the object's bottom: with DefaultZ 10 and
			// height 4 the grid shows 8. ApplySettings adds half the height back.
			this.settings.DefaultZ = prev.CurrentObject.DefaultZ - prev.CurrentObject.GetWorldExtends().z / 2.0;
			// The PDF check only sets hasDocument. The info chunk fills the company and product
			// fields of the fresh settings.
			foreach (FileChunk fileChunk in prev.CurrentObject.NonVisualChunks)
			{
				if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
				{
					this.hasDocument = true;
				}
				if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
				{
					CygFileInfo cygFileInfo = CygFile.DecodeInfoChunk(fileChunk);
					if (cygFileInfo != null)
					{
						this.settings.Company = cygFileInfo.Company;
						this.settings.Product = cygFileInfo.Product;
						this.settings.ProductUrl = cygFileInfo.ProductLink;
						this.settings.ShownProductUrl = cygFileInfo.ProductLinkText;
						this.settings.CompanyUrl = cygFileInfo.CompanyLink;
						this.settings.ShownCompanyUrl = cygFileInfo.CompanyLinkText;
					}
				}
			}
			bool isFlat = false;
			// A zero extent on any axis cannot be divided by, so such an object is forced into
			// distorted (per-axis) scaling and the mode is locked.
			if (this.height == 0.0 || this.width == 0.0 || this.depth == 0.0)
			{
				isFlat = true;
				this.scaleDistorted = true;
			}
			Attribute[] readOnlyAttributes = new Attribute[]
			{
				ReadOnlyAttribute.Yes
			};
			PropertyDefinition propertyDefinition = new PropertyDefinition("ScaleDistorted", ResourceHelper.GetString("strDistorted"), typeof(bool), ResourceHelper.GetString("strScale"), "", this.scaleDistorted);
			if (isFlat)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("PercentX", ResourceHelper.GetString("strPercentX"), typeof(double), ResourceHelper.GetString("strScale"), "", 100.0);
			// Each zero axis also gets read-only percent and size entries, which keeps the setters
			// from dividing by that zero extent.
			if (this.width == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("PercentY", ResourceHelper.GetString("strPercentY"), typeof(double), ResourceHelper.GetString("strScale"), "", 100.0);
			if (this.depth == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("PercentZ", ResourceHelper.GetString("strPercentZ"), typeof(double), ResourceHelper.GetString("strScale"), "", 100.0);
			if (this.height == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("Height", ResourceHelper.GetString("strHeight"), typeof(double), ResourceHelper.GetString("strProps"), "", this.height);
			if (this.height == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("Width", ResourceHelper.GetString("strWidth"), typeof(double), ResourceHelper.GetString("strProps"), "", this.width);
			if (this.width == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("Depth", ResourceHelper.GetString("strDepth"), typeof(double), ResourceHelper.GetString("strProps"), "", this.depth);
			if (this.depth == 0.0)
			{
				propertyDefinition.Attributes = readOnlyAttributes;
			}
			base.Properties.Add(propertyDefinition);
			base.Properties.Add(new PropertyDefinition("PlaceHeight", ResourceHelper.GetString("strPlaceHeight"), typeof(double), ResourceHelper.GetString("strProps"), "", this.settings.DefaultZ));
			base.Properties.Add(new PropertyDefinition("Name", ResourceHelper.GetString("strName"), typeof(string), ResourceHelper.GetString("strProps"), "", prev.CurrentObject.Name));
			propertyDefinition = new PropertyDefinition("FileName", ResourceHelper.GetString("strFileName"), typeof(string), ResourceHelper.GetString("strCategorFile"), "", fileName);
			propertyDefinition.Attributes = readOnlyAttributes;
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("Placing", ResourceHelper.GetString("strPlacing"), typeof(DropMode), ResourceHelper.GetString("strProperties"), "", this.settings.DropMode);
			base.Properties.Add(propertyDefinition);
			propertyDefinition = new PropertyDefinition("FileSize", ResourceHelper.GetString("strFileSize"), typeof(long), ResourceHelper.GetString("strCategorFile"), "", this.fileSize);
			propertyDefinition.Attributes = readOnlyAttributes;
			base.Properties.Add(propertyDefinition);
			Attribute[] pdfEditorAttributes = new Attribute[]
			{
				new EditorAttribute(typeof(PdfFileNameEditor), typeof(UITypeEditor))
			};
			// The document entry uses the PDF file-name editor and starts from
			// settings.DocumentName, which a new ConverterSettings supplies.
			propertyDefinition = new PropertyDefinition("Document", ResourceHelper.GetString("strDocument"), typeof(string), "Document", "", this.settings.DocumentName);
			propertyDefinition.Attributes = pdfEditorAttributes;
			base.Properties.Add(propertyDefinition);
			// OnGetValue reports hasDocument for this key, so the value passed here is only the
			// initial one.
			propertyDefinition = new PropertyDefinition("WithDocument", ResourceHelper.GetString("strWithDocumet"), typeof(bool), "Document", "", this.settings.DocumentName != string.Empty);
			propertyDefinition.Attributes = readOnlyAttributes;
			base.Properties.Add(propertyDefinition);
			base.Properties.Add(new PropertyDefinition("Article", ResourceHelper.GetString("strArticle"), typeof(string), "Information", ResourceHelper.GetString("strInformation"), this.settings.Product));
			base.Properties.Add(new PropertyDefinition("Manufacturer", ResourceHelper.GetString("strManufacturer"), typeof(string), "Information", ResourceHelper.GetString("strInformation"), this.settings.Company));
			base.Properties.Add(new PropertyDefinition("CompanyUrl", ResourceHelper.GetString("strUrlCompany"), typeof(string), "Information", "", this.settings.CompanyUrl));
			base.Properties.Add(new PropertyDefinition("ShownCompanyUrl", ResourceHelper.GetString("strShownCompanyUrl"), typeof(string), "Information", ResourceHelper.GetString("strInformation"), this.settings.ShownCompanyUrl));
			base.Properties.Add(new PropertyDefinition("ProductUrl", ResourceHelper.GetString("strProductUrl"), typeof(string), "Information", "", this.settings.ProductUrl));
			base.Properties.Add(new PropertyDefinition("ShownProductUrl", ResourceHelper.GetString("strShownProductUrl"), typeof(string), "Information", ResourceHelper.GetString("strInformation"), this.settings.ShownProductUrl));
		}

		private void UpdateInfoChunk()
		{
			// The info chunk is rebuilt from the current settings on every ApplySettings call.
			ScaledObjectProperties.WriteInfoChunk(this.preview.CurrentObject, this.filePath, this.settings);
		}

		/// <summary>
		/// Decodes the node's first info chunk and removes it. Non-empty settings fields then
		/// override its values, and a freshly encoded chunk is appended. Empty settings fields keep
		/// the decoded values. If there was no info chunk and every field is empty, nothing is
		/// added.
		/// </summary>
		internal static bool WriteInfoChunk(ISceneNode node, string filePath, ConverterSettings settings)
		{
			CygFileInfo cygFileInfo = null;
			bool result = false;
			for (int i = 0; i < node.NonVisualChunks.Count; i++)
			{
				FileChunk fileChunk = node.NonVisualChunks[i];
				if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
				{
					cygFileInfo = CygFile.DecodeInfoChunk(fileChunk);
					// Removing inside the loop is safe because the loop breaks right after.
					node.NonVisualChunks.Remove(fileChunk);
					// A found chunk always counts as a change, so it is re-added even when no
					// setting overrides it.
					result = true;
					break;
				}
			}
			if (cygFileInfo == null)
			{
				cygFileInfo = new CygFileInfo();
			}
			if (!string.IsNullOrEmpty(settings.Company))
			{
				result = true;
				cygFileInfo.Company = settings.Company;
			}
			if (!string.IsNullOrEmpty(settings.CompanyUrl))
			{
				result = true;
				cygFileInfo.CompanyLink = settings.CompanyUrl;
			}
			if (!string.IsNullOrEmpty(settings.ShownCompanyUrl))
			{
				cygFileInfo.CompanyLinkText = settings.ShownCompanyUrl;
				result = true;
			}
			if (!string.IsNullOrEmpty(settings.Product))
			{
				result = true;
				cygFileInfo.Product = settings.Product;
			}
			if (!string.IsNullOrEmpty(settings.ProductUrl))
			{
				result = true;
				cygFileInfo.ProductLink = settings.ProductUrl;
			}
			if (!string.IsNullOrEmpty(settings.ShownProductUrl))
			{
				result = true;
				cygFileInfo.ProductLinkText = settings.ShownProductUrl;
			}
			if (result)
			{
				node.NonVisualChunks.Add(CygFile.CreateInfoChunk(cygFileInfo));
			}
			return true;
		}

		/// <summary>
		/// Replaces every PDF chunk on the node with one holding the whole named file. An empty
		/// name returns true and leaves the node alone. With a null node the file is still read, so
		/// the result only tells whether it could be read.
		/// </summary>
		internal static bool EmbedPdfChunk(ISceneNode node, string documentName, string filePath)
		{
			if (documentName == string.Empty)
			{
				return true;
			}
			if (node != null)
			{
				for (int i = 0; i < node.NonVisualChunks.Count; i++)
				{
					FileChunk fileChunk = node.NonVisualChunks[i];
					if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
					{
						node.NonVisualChunks.Remove(fileChunk);
						// Stepping i back keeps the element that shifted into the removed slot
						// from being skipped.
						i--;
					}
				}
			}
			// The old PDF chunks are already gone here, so a failed read leaves the node with
			// none.
			FileChunk pdfChunk = null;
			try
			{
				pdfChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF);
				FileInfo fileInfo = new FileInfo(documentName);
				using (FileStream fileStream = fileInfo.Open(FileMode.Open))
				{
					BinaryReader binaryReader = new BinaryReader(fileStream);
					// The buffer is sized to the whole file, and the int cast limits the read
					// length to int.MaxValue bytes.
					pdfChunk.ChunkData = new byte[fileStream.Length];
					binaryReader.Read(pdfChunk.ChunkData, 0, (int)fileStream.Length);
					fileStream.Close();
				}
			}
			catch
			{
				if (pdfChunk != null)
				{
					pdfChunk.Close();
				}
				// Any exception, including a missing or locked file, ends in false after the
				// partly built chunk is closed.
				return false;
			}
			if (node != null)
			{
				node.NonVisualChunks.Add(pdfChunk);
			}
			pdfChunk.Close();
			return true;
		}

		/// <summary>
		/// Walks the node tree depth first. Nodes without a material are skipped, but their
		/// children are still visited. The next two methods walk the tree the same way.
		/// </summary>
		internal static void EnableTwoSidedMaterials(ISceneNode node)
		{
			if (node.Material != null)
			{
				node.Material.TwoSided = true;
			}
			for (int i = 0; i < node.ChildCount; i++)
			{
				ScaledObjectProperties.EnableTwoSidedMaterials(node.GetChild(i));
			}
		}

		internal static void SetSpecularIntensity(ISceneNode node, double intensity)
		{
			if (node.Material != null)
			{
				node.Material.SpecularIntensity = intensity;
			}
			for (int i = 0; i < node.ChildCount; i++)
			{
				ScaledObjectProperties.SetSpecularIntensity(node.GetChild(i), intensity);
			}
		}

		internal static void SetShininess(ISceneNode node, double shininess)
		{
			if (node.Material != null)
			{
				node.Material.Shininess = shininess;
			}
			for (int i = 0; i < node.ChildCount; i++)
			{
				ScaledObjectProperties.SetShininess(node.GetChild(i), shininess);
			}
		}

		/// <summary>
		/// A zero intensity is replaced by DiffuseRateIfZero only when ChangeDiffuseRateIfZero is
		/// set. Otherwise it stays zero. Non-zero intensities are multiplied by DiffuseFactor.
		/// </summary>
		internal static void ApplyDiffuseFactor(ISceneNode node, ConverterSettings settings)
		{
			if (node.Material != null)
			{
				if (node.Material.DiffuseIntensity == 0.0)
				{
					if (settings.ChangeDiffuseRateIfZero)
					{
						node.Material.DiffuseIntensity = settings.DiffuseRateIfZero;
					}
				}
				else
				{
					node.Material.DiffuseIntensity *= settings.DiffuseFactor;
				}
				// The result is capped at 100: 80 with factor 1.5 gives 120, which is stored as
				// 100.
				if (node.Material.DiffuseIntensity > 100.0)
				{
					node.Material.DiffuseIntensity = 100.0;
				}
			}
			for (int i = 0; i < node.ChildCount; i++)
			{
				ScaledObjectProperties.ApplyDiffuseFactor(node.GetChild(i), settings);
			}
		}

		/// <summary>
		/// Material changes are applied to the live node before saving, so they stay in the preview
		/// even if the save fails. The dirty flag is cleared only when the save succeeds.
		/// </summary>
		internal bool ApplyAndSave()
		{
			Cursor current = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			// Material passes run before welding and saving, so the welded geometry and the saved
			// file both carry the adjusted materials.
			if (this.settings.TwoSidedMat)
			{
				ScaledObjectProperties.EnableTwoSidedMaterials(this.preview.CurrentObject);
			}
			if (this.settings.ChangeShininess)
			{
				ScaledObjectProperties.SetShininess(this.preview.CurrentObject, this.settings.Shininess);
			}
			if (this.settings.ChangeSpecularRate)
			{
				ScaledObjectProperties.SetSpecularIntensity(this.preview.CurrentObject, this.settings.SpecularRate);
			}
			// A factor of exactly 1.0 would change nothing, so the pass is skipped even when
			// enabled.
			if (this.settings.DiffuseFactor != 1.0 && this.settings.ChangeDiffuseRate)
			{
				ScaledObjectProperties.ApplyDiffuseFactor(this.preview.CurrentObject, this.settings);
			}
			if (this.settings.WeldMaterials)
			{
				this.preview.CurrentObject.WeldMaterials(true);
				this.preview.CurrentObject.WeldGeometry();
			}
			bool result = this.preview.SaveObject(this.preview.CurrentObject, this.filePath);
			// The cursor is restored whether or not the save succeeded.
			Cursor.Current = current;
			if (result)
			{
				this.isDirty = false;
			}
			return result;
		}

		/// <summary>
		/// When rescale is true, a non-distorted object is resized from its loaded extents by
		/// settings.ScaleFactor. The PDF is embedded again only when the document name changed
		/// since the last successful embed.
		/// </summary>
		private void ApplySettings(bool rescale)
		{
			// lastDocumentName starts as null, so the first call always attempts an embed. An
			// empty name succeeds without touching the node and records the empty name. A failed
			// embed leaves the old name, so the next call tries again.
			if (this.lastDocumentName != this.settings.DocumentName)
			{
				if (ScaledObjectProperties.EmbedPdfChunk(this.preview.CurrentObject, this.settings.DocumentName, this.filePath))
				{
					this.lastDocumentName = this.settings.DocumentName;
				}
			}
			// In uniform mode each setter resets the object and scales it again, so the three
			// calls end with the same uniform scale from ScaleFactor.
			if (!this.scaleDistorted && rescale)
			{
				this.ObjectHeight = this.extents.z * this.settings.ScaleFactor;
				this.ObjectWidth = this.extents.x * this.settings.ScaleFactor;
				this.ObjectDepth = this.extents.y * this.settings.ScaleFactor;
			}
			this.preview.CurrentObject.DropMode = this.settings.DropMode;
			// This uses the extents after any rescale, so the stored bottom-relative height stays
			// under the object: bottom 8 with a new height of 6 gives a DefaultZ of 11.
			this.preview.CurrentObject.DefaultZ = this.settings.DefaultZ + this.preview.CurrentObject.GetWorldExtends().z / 2.0;
			this.UpdateInfoChunk();
		}

		internal void RefreshEmbeddedChunks()
		{
			// Unlike ApplySettings, this embeds the PDF every time, whatever lastDocumentName
			// holds.
			ScaledObjectProperties.EmbedPdfChunk(this.preview.CurrentObject, this.settings.DocumentName, this.filePath);
			ScaledObjectProperties.WriteInfoChunk(this.preview.CurrentObject, this.filePath, this.settings);
		}

		internal void RenameNodes(ISceneNode node, string oldPrefix, string newPrefix)
		{
			// Nodes with empty names, or every node when oldPrefix is null, take newPrefix as
			// their whole name.
			if (oldPrefix == null || node.Name == string.Empty)
			{
				if (newPrefix != null)
				{
					node.Name = newPrefix;
				}
			}
			else if (oldPrefix != string.Empty && node.Name.StartsWith(oldPrefix))
			{
				// For example, with oldPrefix "Chair" and newPrefix "Seat", "Chair_Leg" becomes "Seat_Leg".
				node.Name = node.Name.Replace(oldPrefix, newPrefix);
			}
			for (int i = 0; i < node.ChildCount; i++)
			{
				ISceneNode child = node.GetChild(i);
				this.RenameNodes(child, oldPrefix, newPrefix);
			}
			// Each level of the recursion sets the flag, so one rename marks the properties dirty
			// even when no name changed.
			this.IsDirty = true;
		}

		/// <summary>
		/// Returns the first PropertyDefinition with the key, not its value, or null when none
		/// matches.
		/// </summary>
		public object this[string key]
		{
			get
			{
				foreach (PropertyDefinition propertyDefinition in base.Properties)
				{
					if (propertyDefinition.Key == key)
					{
						return propertyDefinition;
					}
				}
				return null;
			}
		}

		private double ScaleX
		{
			get
			{
				return this.scaleX;
			}
			set
			{
				this.scaleX = value;
				// Percent edits go through the size setter: extents.x 2 and 150 percent give a
				// width of 3. That setter then recomputes the scale from the rounded result.
				this.ObjectWidth = this.extents.x * this.scaleX;
			}
		}

		private double ScaleY
		{
			get
			{
				return this.scaleY;
			}
			set
			{
				this.scaleY = value;
				this.ObjectDepth = this.extents.y * this.scaleY;
			}
		}

		private double ScaleZ
		{
			get
			{
				return this.scaleZ;
			}
			set
			{
				this.scaleZ = value;
				this.ObjectHeight = this.extents.z * this.scaleZ;
			}
		}

		private double ObjectHeight
		{
			get
			{
				return this.height;
			}
			set
			{
				if (this.preview.CurrentObject != null)
				{
					// The ratio is taken against the previously stored height, before rounding the
					// new one, because distorted mode scales the current transform one step
					// further: height 2 set to 3 scales Z by 1.5.
					double ratio = value / this.height;
					this.height = Util.Round(value, this.decimals);
					// Unlike the width and depth setters, this scale is not rounded.
					this.scaleZ = this.height / this.extents.z;
					if (this.scaleDistorted)
					{
						this.preview.CurrentObject.TransformControl.ScaleBy(1.0, 1.0, ratio);
					}
					else
					{
						// Uniform mode first returns the object to its loaded size and then
						// applies an absolute factor: extents.z 2 and height 3 give 1.5 on all
						// axes, and width becomes extents.x × 1.5.
						this.ResetScale();
						this.preview.CurrentObject.TransformControl.ScaleBy(this.scaleZ, this.scaleZ, this.scaleZ);
						this.depth = Util.Round(this.extents.y * this.scaleZ, this.decimals);
						this.width = Util.Round(this.extents.x * this.scaleZ, this.decimals);
						this.scaleY = this.scaleZ;
						// All three scale fields are made equal so that OnSetValue can store the
						// shared value as ScaleFactor.
						this.scaleX = this.scaleY;
					}
					this.preview.Redraw();
					this.IsDirty = true;
				}
			}
		}

		private double ObjectWidth
		{
			get
			{
				return this.width;
			}
			set
			{
				if (this.preview.CurrentObject != null)
				{
					double ratio = value / this.width;
					this.width = Util.Round(value, this.decimals);
					// The X scale is rounded to four decimals, as in the depth setter.
					this.scaleX = Util.Round(value / this.extents.x, this.decimals);
					if (this.scaleDistorted)
					{
						// Distorted mode changes only the X axis, by the step from the old width.
						this.preview.CurrentObject.TransformControl.ScaleBy(ratio, 1.0, 1.0);
					}
					else
					{
						this.ResetScale();
						this.preview.CurrentObject.TransformControl.ScaleBy(this.scaleX, this.scaleX, this.scaleX);
						this.height = Util.Round(this.extents.z * this.scaleX, this.decimals);
						this.depth = Util.Round(this.extents.y * this.scaleX, this.decimals);
						this.scaleY = this.scaleX;
						this.scaleZ = this.scaleY;
					}
					this.preview.Redraw();
					this.IsDirty = true;
				}
			}
		}

		private double ObjectDepth
		{
			get
			{
				return this.depth;
			}
			set
			{
				if (this.preview.CurrentObject != null)
				{
					double ratio = value / this.depth;
					this.depth = Util.Round(value, this.decimals);
					// The Y scale is rounded to four decimals, as in the width setter.
					this.scaleY = Util.Round(value / this.extents.y, this.decimals);
					if (this.scaleDistorted)
					{
						// Distorted mode changes only the Y (depth) axis.
						this.preview.CurrentObject.TransformControl.ScaleBy(1.0, ratio, 1.0);
					}
					else
					{
						this.ResetScale();
						this.preview.CurrentObject.TransformControl.ScaleBy(this.scaleY, this.scaleY, this.scaleY);
						this.height = Util.Round(this.extents.z * this.scaleY, this.decimals);
						this.width = Util.Round(this.extents.x * this.scaleY, this.decimals);
						this.scaleX = this.scaleY;
						this.scaleZ = this.scaleY;
					}
					this.preview.Redraw();
					this.IsDirty = true;
				}
			}
		}

		private void ResetScale()
		{
			Vector3 scaleVector = new Vector3();
			// Each factor maps the current extent back to the loaded one: loaded x 2 and current x
			// 3 give 2/3.
			scaleVector.x = this.initialExtents.x / this.preview.CurrentObject.GetWorldExtends().x;
			scaleVector.y = this.initialExtents.y / this.preview.CurrentObject.GetWorldExtends().y;
			scaleVector.z = this.initialExtents.z / this.preview.CurrentObject.GetWorldExtends().z;
			this.preview.CurrentObject.TransformControl.ScaleBy(scaleVector);
		}

		internal string ObjectName
		{
			get
			{
				return this.objectName;
			}
			set
			{
				// The current root name is the old prefix, so the root and every descendant whose
				// name starts with it are renamed.
				this.RenameNodes(this.preview.CurrentObject, this.preview.CurrentObject.Name, value);
				this.objectName = value;
				this.IsDirty = true;
				// Listeners hear about the rename after the nodes and the stored name have both
				// been updated.
				if (this.ObjectNameChanged != null)
				{
					this.ObjectNameChanged(this);
				}
			}
		}

		internal long FileSize
		{
			get
			{
				return this.fileSize;
			}
		}

		internal string FilePath
		{
			get
			{
				return this.filePath;
			}
			set
			{
				this.filePath = value;
			}
		}

		internal bool IsDirty
		{
			get
			{
				return this.isDirty;
			}
			set
			{
				this.isDirty = value;
			}
		}

		internal bool IsCygFile
		{
			get
			{
				// The comparison is case-sensitive, so ".CYG" does not match.
				return Path.GetExtension(this.filePath) == ".cyg";
			}
		}

		internal ConverterSettings Settings
		{
			get
			{
				return this.settings;
			}
			set
			{
				// Replacing the settings triggers a full reapply, including a uniform rescale from
				// the loaded extents by the new ScaleFactor.
				this.settings = value;
				this.ApplySettings(true);
				if (this.settings.TwoSidedMat)
				{
					ScaledObjectProperties.EnableTwoSidedMaterials(this.preview.CurrentObject);
				}
				if (this.ObjectChanged != null)
				{
					this.ObjectChanged(this);
				}
			}
		}

		public override void OnSetValue(PropertyDefinitionEventArgs e)
		{
			// ObjectChanged fires before the switch, so listeners run before the new value is
			// applied, and also for keys the switch ignores.
			base.OnSetValue(e);
			if (this.ObjectChanged != null)
			{
				this.ObjectChanged(this);
			}
			switch (e.Property.Key)
			{
			// Changing the mode only sets the flag, and the next size edit uses it.
			case "ScaleDistorted":
				this.scaleDistorted = (bool)e.Value;
				break;
			case "PercentX":
				// The grid shows percentages while the scale fields hold factors: 50 becomes 0.5.
				this.ScaleX = (double)e.Value / 100.0;
				break;
			case "PercentY":
				this.ScaleY = (double)e.Value / 100.0;
				break;
			case "PercentZ":
				this.ScaleZ = (double)e.Value / 100.0;
				break;
			case "Height":
				this.ObjectHeight = (double)e.Value;
				break;
			case "Width":
				this.ObjectWidth = (double)e.Value;
				break;
			case "Depth":
				this.ObjectDepth = (double)e.Value;
				break;
			case "PlaceHeight":
				this.settings.DefaultZ = (double)e.Value;
				break;
			case "Name":
				this.ObjectName = (string)e.Value;
				break;
			case "Document":
				this.settings.DocumentName = (string)e.Value;
				break;
			case "Article":
				this.settings.Product = (string)e.Value;
				break;
			case "Manufacturer":
				this.settings.Company = (string)e.Value;
				break;
			case "CompanyUrl":
				this.settings.CompanyUrl = (string)e.Value;
				break;
			case "ShownCompanyUrl":
				this.settings.ShownCompanyUrl = (string)e.Value;
				break;
			case "ProductUrl":
				this.settings.ProductUrl = (string)e.Value;
				break;
			case "ShownProductUrl":
				this.settings.ShownProductUrl = (string)e.Value;
				break;
			case "Placing":
				this.settings.DropMode = (DropMode)e.Value;
				break;
			default:
				// Unhandled keys, such as read-only ones, return before the object is marked dirty
				// or settings are reapplied.
				return;
			}
			this.isDirty = true;
			// False means no rescale here, since the case above has already applied its own
			// scaling.
			this.ApplySettings(false);
			// Only a uniform scale is stored, so distorted edits keep the last uniform
			// ScaleFactor.
			if (this.scaleX == this.scaleY && this.scaleX == this.scaleZ)
			{
				this.settings.ScaleFactor = this.scaleX;
			}
		}

		public override void OnGetValue(PropertyDefinitionEventArgs e)
		{
			// Each handled key replaces the value with live state before the base call.
			// Percentages are scale × 100.
			switch (e.Property.Key)
			{
			case "PercentX":
				e.Value = this.ScaleX * 100.0;
				break;
			case "PercentY":
				e.Value = this.ScaleY * 100.0;
				break;
			case "PercentZ":
				e.Value = this.ScaleZ * 100.0;
				break;
			case "Height":
				e.Value = this.ObjectHeight;
				break;
			case "Width":
				e.Value = this.ObjectWidth;
				break;
			case "Depth":
				e.Value = this.ObjectDepth;
				break;
			case "PlaceHeight":
				e.Value = this.settings.DefaultZ;
				break;
			case "Name":
				e.Value = this.ObjectName;
				break;
			case "ScaleDistorted":
				e.Value = this.scaleDistorted;
				break;
			case "FileName":
				e.Value = this.filePath;
				break;
			case "FileSize":
				e.Value = this.fileSize;
				break;
			case "Document":
				e.Value = this.settings.DocumentName;
				break;
			case "WithDocument":
				e.Value = this.hasDocument;
				break;
			case "Article":
				e.Value = this.settings.Product;
				break;
			case "Manufacturer":
				e.Value = this.settings.Company;
				break;
			case "ProductUrl":
				e.Value = this.settings.ProductUrl;
				break;
			case "ShownProductUrl":
				e.Value = this.settings.ShownProductUrl;
				break;
			case "CompanyUrl":
				e.Value = this.settings.CompanyUrl;
				break;
			case "ShownCompanyUrl":
				e.Value = this.settings.ShownCompanyUrl;
				break;
			case "Placing":
				e.Value = this.settings.DropMode;
				break;
			}
			// The base call runs after e.Value has been filled in.
			base.OnGetValue(e);
		}

		private long fileSize;

		private double scaleX = 1.0;

		private double scaleY = 1.0;

		private double scaleZ = 1.0;

		private double height;

		private double width;

		private double depth;

		private string objectName = string.Empty;

		private bool scaleDistorted;

		private bool hasDocument;

		private TorvolioPreview preview;

		private string filePath = string.Empty;

		private bool isDirty;

		private ConverterSettings settings;

		/// <summary>
		/// Loaded world extents that set the base for percentages and for settings-driven
		/// rescaling.
		/// </summary>
		private Vector3 extents = new Vector3();

		/// <summary>
		/// Set to 4 in the constructor and left at 0 when it returns early.
		/// </summary>
		private int decimals;

		/// <summary>
		/// Loaded world extents used as the target when ResetScale undoes earlier scaling.
		/// </summary>
		private Vector3 initialExtents = Vector3.zeroVector;

		/// <summary>
		/// Name of the last document embedded successfully, compared in ApplySettings to avoid
		/// re-reading an unchanged file.
		/// </summary>
		private string lastDocumentName;

		public delegate void ObjectChangedHandler(object sender);
	}
}
