/*
 * Shows a symbol read from a file chunk in a 2D view and writes it back as a chunk. ReadChunk
 * replaces the stored symbol and applies its transformation to its objects. It draws them only
 * once the Load handler has set symbolShown; before that, the Load handler draws whatever symbol
 * is stored. The open button replaces the symbol from a file through a registered symbol loader
 * and redraws it, without applying any transformation.
 */
namespace Torvolio.CyCatalog.ChunkData
{
	using System;
	using System.Windows.Forms;

	using Torvolio.CyCore.Serialization;
	using Torvolio.CyCore.V2D;
	using Torvolio.CyGUI;
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.IO;
	
	/// <summary>
	/// Summary description for SymbolChunkPage.
	/// </summary>
	public class	SymbolChunkPage : ChunkDataPage
	{
		#region initialization

		public	SymbolChunkPage()
			: base( TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL, CyCatalog.ResourceHelper.GetString("strChunkSymbolDescription") )
		{
			InitializeComponent();
		}

		public override	void	Initialize()
		{
		}

		public override	void	ReadChunk( FileChunk fileChunk )
		{ 
			if (fileChunk == null) return;

			try
			{
				// The view is cleared only if a previous symbol was actually drawn, which requires
				// the Load handler to have run.
				if (this.symbol != null && this.symbolShown)
					this.viewControl.ClearView();

				this.symbol = SymbolLoader.ReadSymbolChunk(fileChunk);

				// A chunk that yields no symbol leaves the field null, so WriteChunk then returns
				// null.
				if (this.symbol == null)
					return;

				V2DObjectList	objects = this.symbol.V2DObjects;

				// The identity matrix is skipped because it would not change the objects.
				if (this.symbol.Transformation != null && this.symbol.Transformation != Matrix4.identityMatrix)
				{
					objects.Transform( this.symbol.Transformation );
				}
				if (this.symbolShown)
					this.viewControl.Add( objects, true, false );
			}
			catch (Exception ex)
			{
				// Errors are logged and swallowed, and the field may already hold the new symbol.
				Logging.Log( this, "ReadChunk", ex.Message, LoggingType.Error );
			}
		}
		
		public override	FileChunk	WriteChunk()
		{ 
			try
			{
				// A missing symbol or one with no objects writes no chunk, so the caller receives
				// null.
				if (this.symbol != null && this.symbol.V2DObjects != null && this.symbol.V2DObjects.Count > 0)
				{				
					return SymbolWriter.CreateSymbolChunk( this.symbol );
				}
			}
			catch (Exception ex)
			{
				Logging.Log( this, "WriteChunk", ex.Message, LoggingType.Error );
			}

			return null;
		}

		#endregion

		#region implementation

		private	void	btnOpenSymbolFile_Click(object sender, System.EventArgs e)
		{
			try
			{
				IORegister	reg				= IOManager.IORegistry[CyFileType.Symbol];
				using (var	dialog			= new CyOpenFileDialog( CyFileType.Symbol, reg.Loaders ))

				if (dialog.ShowDialog() == DialogResult.OK)
				{
					var	loader			= dialog.ChosenLoader as SymbolLoader;

					if (loader != null)
					{
						this.symbol =  loader.LoadSymbol( dialog.ChosenFile );
		
						if (this.symbol != null && this.symbol.V2DObjects != null && this.symbol.V2DObjects.Count > 0 && this.viewControl != null)
						{				
							this.viewControl.ClearView();

							V2DObjectList	objects = this.symbol.V2DObjects;

							this.viewControl.Add(objects, true, false);
						}
					}
				}
			}
			catch(Exception ex)
			{
				Logging.Log( this, "btnOpenSymbolFile_Click", ex.Message, LoggingType.Error );
			}
		}

		private	void	SymbolChunkPageLoad(object sender, System.EventArgs e)
		{
			this.viewControl.ClearView();

            if (this.symbol != null && this.symbol.V2DObjects != null && this.symbol.V2DObjects.Count > 0)
            {
                var objects = symbol.V2DObjects;
                this.viewControl.Add(objects, true, false);
            }

			// From here on, ReadChunk draws each new symbol itself.
			this.symbolShown = true;
		}

		#endregion implementation

		#region Windows-Created Code
		
		private	View2DControl	viewControl;
		private	Button			btnOpenSymbolFile;
		private	PersistentSymbol	symbol;
		private	bool			symbolShown;

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SymbolChunkPage));
			this.viewControl = new View2DControl();
			this.btnOpenSymbolFile = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// view2DControl1
			// 
			this.viewControl.AccessibleDescription = resources.GetString("view2DControl1.AccessibleDescription");
			this.viewControl.AccessibleName = resources.GetString("view2DControl1.AccessibleName");
			this.viewControl.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("view2DControl1.Anchor")));
			this.viewControl.AutoScroll = ((bool)(resources.GetObject("view2DControl1.AutoScroll")));
			this.viewControl.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("view2DControl1.AutoScrollMargin")));
			this.viewControl.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("view2DControl1.AutoScrollMinSize")));
			this.viewControl.BackColor = System.Drawing.Color.White;
			this.viewControl.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("view2DControl1.BackgroundImage")));
			this.viewControl.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("view2DControl1.Dock")));
			this.viewControl.Enabled = ((bool)(resources.GetObject("view2DControl1.Enabled")));
			this.viewControl.Font = ((System.Drawing.Font)(resources.GetObject("view2DControl1.Font")));
			this.viewControl.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("view2DControl1.ImeMode")));
			this.viewControl.Location = ((System.Drawing.Point)(resources.GetObject("view2DControl1.Location")));
			this.viewControl.Name = "view2DControl1";
			this.viewControl.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("view2DControl1.RightToLeft")));
			this.viewControl.Size = ((System.Drawing.Size)(resources.GetObject("view2DControl1.Size")));
			this.viewControl.TabIndex = ((int)(resources.GetObject("view2DControl1.TabIndex")));
			this.viewControl.Visible = ((bool)(resources.GetObject("view2DControl1.Visible")));
			// 
			// btnOpenSymbolFile
			// 
			this.btnOpenSymbolFile.AccessibleDescription = resources.GetString("btnOpenSymbolFile.AccessibleDescription");
			this.btnOpenSymbolFile.AccessibleName = resources.GetString("btnOpenSymbolFile.AccessibleName");
			this.btnOpenSymbolFile.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnOpenSymbolFile.Anchor")));
			this.btnOpenSymbolFile.AutoSize = ((bool)(resources.GetObject("btnOpenSymbolFile.AutoSize")));
			this.btnOpenSymbolFile.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnOpenSymbolFile.BackgroundImage")));
			this.btnOpenSymbolFile.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnOpenSymbolFile.Dock")));
			this.btnOpenSymbolFile.Enabled = ((bool)(resources.GetObject("btnOpenSymbolFile.Enabled")));
			this.btnOpenSymbolFile.Font = ((System.Drawing.Font)(resources.GetObject("btnOpenSymbolFile.Font")));
			this.btnOpenSymbolFile.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnOpenSymbolFile.ImeMode")));
			this.btnOpenSymbolFile.Location = ((System.Drawing.Point)(resources.GetObject("btnOpenSymbolFile.Location")));
			this.btnOpenSymbolFile.Name = "btnOpenSymbolFile";
			this.btnOpenSymbolFile.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnOpenSymbolFile.RightToLeft")));
			this.btnOpenSymbolFile.Size = ((System.Drawing.Size)(resources.GetObject("btnOpenSymbolFile.Size")));
			this.btnOpenSymbolFile.TabIndex = ((int)(resources.GetObject("btnOpenSymbolFile.TabIndex")));
			this.btnOpenSymbolFile.Text = resources.GetString("btnOpenSymbolFile.Text");
			this.btnOpenSymbolFile.Visible = ((bool)(resources.GetObject("btnOpenSymbolFile.Visible")));
			this.btnOpenSymbolFile.Click += new System.EventHandler(this.btnOpenSymbolFile_Click);
			// 
			// SymbolChunkPage
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.btnOpenSymbolFile);
			this.Controls.Add(this.viewControl);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "SymbolChunkPage";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.Load += new System.EventHandler(this.SymbolChunkPageLoad);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
