/*
 * A WinForms property page that edits jamb-sill, eaves, parapet-wall, wall-distance and
 * construction-thickness values for one roof section, chosen by section index inside the
 * RoofStyleBaseProperties held in Data. UpdateDialogData(false) copies the section's JampSillProps
 * and first crease into the editors, then fills a combo box with distinct edge heights read from
 * freshly rebuilt roof polygons. UpdateDialogData(true) writes back only thickness and wall
 * distance. The height editors write through at once: a JampSillProps setter turns the entered
 * value into a new crease height, the inferior purlin's support height moves by the same delta,
 * and StartFireUpdateDialog and OnDialogPageChanged are then raised.
 */
using System;
using System.Resources;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Diagnostics;
using Infragistics.Win.Misc;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// Can be built fully at once, or only sized and titled from resources, with its controls
	/// created later in PostInitialize.
	/// </summary>
	public class JampSillPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// The roof passed to the constructor; only FillCboTransferHeight reads it, while every
		/// other member reads the roof from Data.
		/// </summary>
		private RoofStyleBaseProperties roof;
		/// <summary>
		/// Index into RoofSections; it is -1 when the parameterless constructor is used.
		/// </summary>
		private int current_SectionIndex;
		private Infragistics.Win.Misc.UltraGroupBox grpJambWall;
		private Infragistics.Win.Misc.UltraGroupBox grpEaves;
		private System.Windows.Forms.Label lblJampWallDistance;
		private System.Windows.Forms.Label label2;
		private Torvolio.CyGUI.Controls.NumericEditor numJambWallDistance;
		private Infragistics.Win.Misc.UltraGroupBox grpJambSill;
		private System.Windows.Forms.Label lblEavesHeight;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label3;
		private Torvolio.CyGUI.Controls.NumericEditor numEavesHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numJambSillHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numJambSillHeightBE;
		private System.Windows.Forms.Label lblTransferHeight;
		private System.Windows.Forms.ComboBox cboTransferHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numParapetWallHeight;
		private Torvolio.CyGUI.Sketches.SketchStatic sketchStatic;
		private Torvolio.CyGUI.Controls.NumericEditor numConstructionThickness;
		private System.Windows.Forms.Label label4;
		private System.ComponentModel.IContainer components;
		
		public JampSillPropertiesPage() : this(null, -1)
		{
		}
		
		public JampSillPropertiesPage(RoofStyleBaseProperties roofStyle, int sectionIndex) : this(roofStyle, sectionIndex, false)
		{
		}
		
		/// <summary>
		/// With preInitialize true, no controls are created here, so PostInitialize must run before
		/// any handler or UpdateDialogData touches the editors.
		/// </summary>
		public JampSillPropertiesPage(RoofStyleBaseProperties roofStyle, int sectionIndex, bool preInitialize)
		{
			roof = roofStyle;
			current_SectionIndex = sectionIndex;
			if (preInitialize)
			{
				preInitialized = true;
				ResourceManager resources = new ResourceManager(typeof(Torvolio.PlugIns.RoofConstruction.JampSillPropertiesPage));
				preInitSize = ((Size)(resources.GetObject("$this.Size")));
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent_();
			}
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		/// <summary>
		/// The flag stops nested calls, for example a ValueChanged handler calling
		/// UpdateDialogData(true) while a load is still setting editor values; such a nested call
		/// returns None.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.None;
			}
			updatingDialogData = true;
			try
			{
			RoofStyleBaseProperties roofStyle = Data as RoofStyleBaseProperties;
			// Crease 0 of the section is the reference crease whose thickness and height this page
			// edits; ReferenceCrease resolves the same crease.
			RoofCrease crease = roofStyle.RoofSections[current_SectionIndex].RoofCreases[0];
			JampSillProperties jampsillProps= roofStyle.RoofSections[current_SectionIndex].JampSillProps;		
			
			// A section without JampSillProps reports Invalid and changes nothing.
			if( jampsillProps == null )
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Invalid;
			}
			UpdateDialogDataResult result;
			// False means load from the model into the controls, which also rebuilds the
			// transfer-height list.
			if( updateDialogData == false )
			{
				numConstructionThickness.Value = crease.ConstructionThickness;
				
				numEavesHeight.Value = jampsillProps.GetEavesHeightTopCladding();
				numJambWallDistance.Value = jampsillProps.JambWallDistance;
				
				numParapetWallHeight.Value = jampsillProps.GetParapetWallHeight();
				numJambSillHeight.Value=jampsillProps.GetJambSillHeight();
				numJambSillHeightBE.Value=jampsillProps.GetJambSillHeightBE();
				FillCboTransferHeight();
				result = UpdateDialogDataResult.DataReadOnly;
			}
			else
			{
				// Only these two values are written here, because the height editors already write
				// to the model in their own handlers.
				crease.ConstructionThickness = numConstructionThickness.Value;
				jampsillProps.JambWallDistance = numJambWallDistance.Value;
				
				result = UpdateDialogDataResult.DataChanged;
			}
			updatingDialogData = false;
			return result;
			}
			finally
			{
				updatingDialogData = false;
			}
		}
		
		/// <summary>
		/// Roof polygons from the last FillCboTransferHeight run, replaced on each run.
		/// </summary>
		protected Poly3List mSurfaces = new Poly3List();
		
		/// <summary>
		/// Unrounded z values kept in step with the combo items, so item i shows the rounded form
		/// of mHeights[i].
		/// </summary>
		private DoubleCollection mHeights = new DoubleCollection();
		
		/// <summary>
		/// Last combo index applied to the model; -1 until FillCboTransferHeight first preselects
		/// an item.
		/// </summary>
		private int mSelectedIndex = - 1;
		
		private void InitializeComponent_()
		{
			InitializeComponent();
			this.Text = ResourceHelper.GetString("JampSillPage");
			this.sketchStatic.Image = new Bitmap(typeof(Torvolio.PlugIns.RoofConstruction.JampSillPropertiesPage), "Images.JampsillFree.jpg");
		}
		
		/// <summary>
		/// The combo stays disabled unless at least two distinct heights are found, and any
		/// exception is logged and swallowed.
		/// </summary>
		private void FillCboTransferHeight()
		{
			try
			{
				this.cboTransferHeight.Enabled = false;
				this.cboTransferHeight.Items.Clear();
				this.mHeights.Clear();
				this.mSurfaces = new Poly3List();
				RoofShapeProperties roofProps = roof as RoofShapeProperties;
				
				if( roofProps != null )
				{
					// Surfaces are rebuilt first so the listed heights match the current section
					// values rather than stale geometry.
					roofProps.TheRoofBuffer.RebuildSurfaces(false);
					this.mSurfaces = roofProps.TheRoofBuffer.Roof.GetRoofPolygons();
				}
				
				if( this.mSurfaces.Count < 1 )
				{
					return;
				}
				string cboAddTransferHeight = "";
				foreach( Poly3 poly in this.mSurfaces )
				{
					foreach( Vector3 v in poly.Points )
					{
						// Every polygon point is expected to be a CyRoofEdge; any other point type
						// makes the cast throw, which ends the fill through the catch below.
						CyRoofEdge edge = (CyRoofEdge) v;
						CyRoofEdgeInfo edgeInfo= edge.Info;
						if (edgeInfo==null)
						{
							continue;
						}
						// Only type IDs 1, 10 and 5 add entries, each with its own resource
						// suffix; edges of other types or without info are skipped.
						int typeID=edgeInfo.TypeID;
						switch (typeID)
						{
							case 1:
								//高度的比较应该是四舍五入才对
								double EavesHeight=edge.z;
								// Example: z = 2.50004 is stored raw and shown as 2.5; a later z =
								// 2.49998 also rounds to 2.5 and is only 0.00004 from the stored
								// value, so IsHeightExist skips it.
								EavesHeight=Util.Round(EavesHeight,4);
								if (IsHeightExist(EavesHeight))
								{
									break;
								}
								this.mHeights.Add( edge.z );
								cboAddTransferHeight=ResourceHelper.GetString("JampSill_cbo_eaves");
								this.cboTransferHeight.Items.Add( EavesHeight.ToString()+cboAddTransferHeight);
								break;
							case 10:
								double AufSchiebungHeight=edge.z;
								AufSchiebungHeight=Util.Round(AufSchiebungHeight,4);
								if (IsHeightExist(AufSchiebungHeight))
								{
									break;
								}
								this.mHeights.Add( edge.z );
								cboAddTransferHeight=ResourceHelper.GetString("JampSill_cbo_aufschiebung");
								this.cboTransferHeight.Items.Add( AufSchiebungHeight.ToString()+cboAddTransferHeight);
								break;
							case 5:
								double CreaseHeight = edge.z;
								CreaseHeight=Util.Round(CreaseHeight,4);
								if (IsHeightExist(CreaseHeight))
								{
									break;
								}
								this.mHeights.Add( edge.z );
								cboAddTransferHeight=ResourceHelper.GetString("JampSill_cbo_crease");
								this.cboTransferHeight.Items.Add(CreaseHeight.ToString()+cboAddTransferHeight);
								break;
							default:
								break;
						}
					}
				}
				
				// With a single height there is nothing to choose, so the combo remains disabled
				// and mSelectedIndex keeps its old value.
				if( this.cboTransferHeight.Items.Count > 1 )
				{
					if (this.cboTransferHeight.Items[0] != null)
					{
						this.mSelectedIndex = 0;
						// The item within 0.0001 of the current eaves height is preselected, and
						// index 0 is used when none matches.
						double refHeight = this.ReferenceCrease.ParentSection.JampSillProps.GetEavesHeight();
						for( int i = 0; i < this.mHeights.Count; i ++ )
						{
							if( Util.Abs( this.mHeights[i].Value - refHeight ) < 0.0001 )
							{
								this.mSelectedIndex = i;
								break;
							}
						}
						// mSelectedIndex already equals this index, so the SelectedValueChanged
						// handler sees no change and writes nothing during the fill.
						this.cboTransferHeight.SelectedIndex = mSelectedIndex;
						this.cboTransferHeight.Text = this.cboTransferHeight.Items[mSelectedIndex].ToString();
						this.cboTransferHeight.Enabled = true;
					}					
				}
			}
			catch( Exception exception )
			{
				Logging.Log( this, exception.StackTrace, LoggingType.Error );
			}
		}
		
		/// <summary>
		/// Returns the number before the first space of an item's text; text without a space makes
		/// Remove throw, so the result is 0.
		/// </summary>
		private double GetHeight( object item )
		{
			try
			{
				string s = item.ToString();
				int spaceIndex = s.IndexOf(" ");
				int trimLength = s.Length - spaceIndex;
				return double.Parse(s.Remove(spaceIndex, trimLength));
				
			}
			catch
			{
				return 0;
			}
		}
		
		/// <summary>
		/// Reads the raw stored height, so the index must lie within mHeights.
		/// </summary>
		private double GetHeight( int index )
		{
			return this.mHeights[ index ].Value;
		}
		
		/// <summary>
		/// Uses the same 0.0001 tolerance as the preselection step in FillCboTransferHeight.
		/// </summary>
		private bool IsHeightExist( double height )
		{
			foreach( DoubleObject h in this.mHeights )
			{
				if( Util.Abs( h.Value - height ) < 0.0001 )
				{
					return true;
				}
			}
			return false;
		}
		
		/// <summary>
		/// Null whenever Data is not a RoofStyleBaseProperties or the section or crease index is
		/// out of range, because any exception is caught.
		/// </summary>
		private RoofCrease ReferenceCrease
		{
			get
			{
				try
				{
					RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
					return roofProps.RoofSections[current_SectionIndex].RoofCreases[0];
				}
				catch
				{
					return null;
				}
			}
		}
		
		/// <summary>
		/// SetEavesHeight runs twice, once to compare against the current crease height and once to
		/// assign it, so the refresh fires only when the height actually changes.
		/// </summary>
		private void eaveheight_ValueChanged(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			if( this.ReferenceCrease != null )
			{
				if (!Util.NearEqual(this.ReferenceCrease.ParentSection.JampSillProps.SetEavesHeight(numEavesHeight.Value),this.ReferenceCrease.Height))
				{
					this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetEavesHeight(numEavesHeight.Value);
					roofProps.StartFireUpdateDialog();
					this.OnDialogPageChanged(this, e);
				}			 
			} 
		}
		
		/// <summary>
		/// Each layout pass places the editors on the sketch, reloads the page if the eaves value
		/// is stale, and highlights this section in the 3D preview.
		/// </summary>
		private void JampSillPropertiesPage_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
		{
			try
			{
				// Add controls to SketchStatic
				const double rightOffset = 6;
				
				// Example: with rightOffset 6 the "ht" editor is placed at (13, 218).
				this.sketchStatic.AddControl(numEavesHeight, new Vector2(19 - rightOffset,224-rightOffset),"ht");
				this.sketchStatic.AddControl(numJambSillHeight,new Vector2(296-rightOffset,181-rightOffset),"ha");
				this.sketchStatic.AddControl(numJambSillHeightBE,new Vector2(224-rightOffset,240-rightOffset),"hs");
				this.sketchStatic.AddControl(numJambWallDistance,new Vector2(157-rightOffset,34-rightOffset),"a");
				this.sketchStatic.AddControl(numParapetWallHeight,new Vector2(259-rightOffset,218-rightOffset),"hk");
				this.sketchStatic.AddControl(numConstructionThickness,new Vector2(270-rightOffset,62-rightOffset),"k");
				int antsplit=this.current_SectionIndex;
				// A mismatch, such as after another page changed the eaves height, triggers a full
				// reload from the model.
				if (!Util.NearEqual(this.numEavesHeight.Value,this.ReferenceCrease.ParentSection.JampSillProps.GetEavesHeight()))
				{
					this.UpdateDialogData(false);
				}				
				
				RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
				if( roofProps != null )
				{
					if( roofProps.Preview3D != null )
					{
						BaseRoof roof = roofProps.Preview3D.Tag as BaseRoof;
						if( roof != null )
						{
							// Marks the current section's material and makes it transparent in the
							// preview scene before redrawing.
							roof.PreviewSetCurrentMaterial(antsplit);
							RoofSection tSection=roofProps.RoofSections[antsplit];
							ISceneNode tnode=roof.GetVisualizationObject();
							((RoofStyleProperties)(object)roofProps).SetRoofSectionTransparent(tnode,tSection);
							roofProps.Preview3D.Redraw();
						}
					}
				}
			}
			catch( Exception exception )
			{
				Logging.Log( this, exception.StackTrace, LoggingType.Error );
			}
		}
		
		/// <summary>
		/// Example: if the crease height was 3.0 and the setter returns 3.2, the purlin SuppHeight
		/// changes by -(3.0 - 3.2) = +0.2.
		/// </summary>
		private void cstHeight_ValueChanged(object sender, System.EventArgs e)
		{
			double oldheight=this.ReferenceCrease.Height;
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetJambSillHeight(numJambSillHeight.Value);
			this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight = this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight - (oldheight - this.ReferenceCrease.Height);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(this, e);
		}
		
		/// <summary>
		/// UpdateDialogData(true) writes wall distance as well as thickness, so both stay in step
		/// with the editors.
		/// </summary>
		private void cstThickness_ValueChanged(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			this.UpdateDialogData(true);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(sender, e);
		}
		
		/// <summary>
		/// Shares the write path of cstThickness_ValueChanged, since UpdateDialogData(true) saves
		/// both fields.
		/// </summary>
		private void jampdistance_ValueChanged(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			this.UpdateDialogData(true);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(sender, e);
		}
		
		/// <summary>
		/// Same purlin-shift rule as cstHeight_ValueChanged, using the BE jamb-sill setter.
		/// </summary>
		private void cstHeightBE_ValueChanged(object sender, System.EventArgs e)
		{
			double oldheight=this.ReferenceCrease.Height;
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetJambSillHeightBE(this.numJambSillHeightBE.Value);
			this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight = this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight - (oldheight - this.ReferenceCrease.Height);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(this, e);
		}
		
		/// <summary>
		/// Same purlin-shift rule, with the parapet-wall height turned into the crease height.
		/// </summary>
		private void shkHeight_ValueChanged(object sender, System.EventArgs e)
		{
			double oldheight=this.ReferenceCrease.Height;
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetParapetWallHeight(numParapetWallHeight.Value);
			this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight = this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight - (oldheight - this.ReferenceCrease.Height);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(this, e);
		}
		
		/// <summary>
		/// The editor shows the eaves height at the top of the cladding, matching
		/// GetEavesHeightTopCladding used when loading.
		/// </summary>
		private void numEavesHeight_ValueChanged(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			double oldheight=this.ReferenceCrease.Height;
			this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetEavesHeightTopCladding(this.numEavesHeight.Value);
			this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight = this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight - (oldheight - this.ReferenceCrease.Height);
			roofProps.StartFireUpdateDialog();
			this.OnDialogPageChanged(this, e);	
		}
		
		private void cboEavesHeight_Leave(object sender, System.EventArgs e)
		{
		}
		
		private void cboEavesHeight_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}
		
		/// <summary>
		/// Example: the selected stored height is 3.0 and the current eaves height is 2.8, so
		/// distance = 0.2 and the eaves editor rises by 0.2 before the crease and purlin heights
		/// follow.
		/// </summary>
		private void cboEavesHeight_SelectedValueChanged(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties roofProps = Data as RoofStyleBaseProperties;
			if( this.ReferenceCrease != null && this.mSelectedIndex != this.cboTransferHeight.SelectedIndex )
			{
				this.mSelectedIndex = this.cboTransferHeight.SelectedIndex;
				double deltaHeight = this.GetHeight( this.cboTransferHeight.SelectedIndex );
				double oldHeight = this.ReferenceCrease.ParentSection.JampSillProps.GetEavesHeight();
				double distance = deltaHeight - oldHeight;
				// While the combo is disabled, the index is still recorded above but no height is
				// changed.
				if (this.cboTransferHeight.Enabled)
				{
					this.numEavesHeight.Value += distance;
					double height=this.ReferenceCrease.Height;
					this.ReferenceCrease.Height = this.ReferenceCrease.ParentSection.JampSillProps.SetEavesHeightTopCladding(this.numEavesHeight.Value);
					this.ReferenceCrease.ParentSection.InferiorPurlin.SuppHeight -= (height - this.ReferenceCrease.Height);
					roofProps.StartFireUpdateDialog();
					this.OnDialogPageChanged(this, e);
				}
				
			}
		}
		
		/// <summary>
		/// Every numeric editor gets a range of -1000 to 1000, a default of 0.15 and a length value
		/// type, and all the ValueChanged, combo and Layout handlers are attached here.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JampSillPropertiesPage));
			this.grpJambWall = new Infragistics.Win.Misc.UltraGroupBox();
			this.numParapetWallHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numJambWallDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label2 = new System.Windows.Forms.Label();
			this.lblJampWallDistance = new System.Windows.Forms.Label();
			this.grpEaves = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblTransferHeight = new System.Windows.Forms.Label();
			this.cboTransferHeight = new System.Windows.Forms.ComboBox();
			this.numEavesHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblEavesHeight = new System.Windows.Forms.Label();
			this.grpJambSill = new Infragistics.Win.Misc.UltraGroupBox();
			this.numConstructionThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label4 = new System.Windows.Forms.Label();
			this.numJambSillHeightBE = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numJambSillHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label1 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.sketchStatic = new Torvolio.CyGUI.Sketches.SketchStatic();
			((System.ComponentModel.ISupportInitialize)(this.grpJambWall)).BeginInit();
			this.grpJambWall.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numParapetWallHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambWallDistance)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpEaves)).BeginInit();
			this.grpEaves.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpJambSill)).BeginInit();
			this.grpJambSill.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numConstructionThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambSillHeightBE)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambSillHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpJambWall
			// 
			this.grpJambWall.Controls.Add(this.numParapetWallHeight);
			this.grpJambWall.Controls.Add(this.numJambWallDistance);
			this.grpJambWall.Controls.Add(this.label2);
			this.grpJambWall.Controls.Add(this.lblJampWallDistance);
			resources.ApplyResources(this.grpJambWall, "grpJambWall");
			this.grpJambWall.Name = "grpJambWall";
			// 
			// numParapetWallHeight
			// 
			this.numParapetWallHeight.BackColor = System.Drawing.Color.Transparent;
			this.numParapetWallHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numParapetWallHeight, "numParapetWallHeight");
			this.numParapetWallHeight.MaxValue = 1000;
			this.numParapetWallHeight.MinValue = -1000;
			this.numParapetWallHeight.Name = "numParapetWallHeight";
			this.numParapetWallHeight.Value = 0.15;
			this.numParapetWallHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numParapetWallHeight.ValueChanged += new System.EventHandler(this.shkHeight_ValueChanged);
			// 
			// numJambWallDistance
			// 
			this.numJambWallDistance.BackColor = System.Drawing.Color.Transparent;
			this.numJambWallDistance.DecimalPlaces = -4;
			resources.ApplyResources(this.numJambWallDistance, "numJambWallDistance");
			this.numJambWallDistance.MaxValue = 1000;
			this.numJambWallDistance.MinValue = -1000;
			this.numJambWallDistance.Name = "numJambWallDistance";
			this.numJambWallDistance.Value = 0.15;
			this.numJambWallDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numJambWallDistance.ValueChanged += new System.EventHandler(this.jampdistance_ValueChanged);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// lblJampWallDistance
			// 
			resources.ApplyResources(this.lblJampWallDistance, "lblJampWallDistance");
			this.lblJampWallDistance.Name = "lblJampWallDistance";
			// 
			// grpEaves
			// 
			this.grpEaves.Controls.Add(this.lblTransferHeight);
			this.grpEaves.Controls.Add(this.cboTransferHeight);
			this.grpEaves.Controls.Add(this.numEavesHeight);
			this.grpEaves.Controls.Add(this.lblEavesHeight);
			resources.ApplyResources(this.grpEaves, "grpEaves");
			this.grpEaves.Name = "grpEaves";
			// 
			// lblTransferHeight
			// 
			resources.ApplyResources(this.lblTransferHeight, "lblTransferHeight");
			this.lblTransferHeight.Name = "lblTransferHeight";
			// 
			// cboTransferHeight
			// 
			resources.ApplyResources(this.cboTransferHeight, "cboTransferHeight");
			this.cboTransferHeight.Name = "cboTransferHeight";
			this.cboTransferHeight.SelectedIndexChanged += new System.EventHandler(this.cboEavesHeight_SelectedIndexChanged);
			this.cboTransferHeight.Leave += new System.EventHandler(this.cboEavesHeight_Leave);
			this.cboTransferHeight.SelectedValueChanged += new System.EventHandler(this.cboEavesHeight_SelectedValueChanged);
			// 
			// numEavesHeight
			// 
			this.numEavesHeight.BackColor = System.Drawing.Color.Transparent;
			this.numEavesHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numEavesHeight, "numEavesHeight");
			this.numEavesHeight.MaxValue = 1000;
			this.numEavesHeight.MinValue = -1000;
			this.numEavesHeight.Name = "numEavesHeight";
			this.numEavesHeight.Value = 0.15;
			this.numEavesHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numEavesHeight.ValueChanged += new System.EventHandler(this.numEavesHeight_ValueChanged);
			// 
			// lblEavesHeight
			// 
			resources.ApplyResources(this.lblEavesHeight, "lblEavesHeight");
			this.lblEavesHeight.Name = "lblEavesHeight";
			// 
			// grpJambSill
			// 
			this.grpJambSill.Controls.Add(this.numConstructionThickness);
			this.grpJambSill.Controls.Add(this.label4);
			this.grpJambSill.Controls.Add(this.numJambSillHeightBE);
			this.grpJambSill.Controls.Add(this.numJambSillHeight);
			this.grpJambSill.Controls.Add(this.label1);
			this.grpJambSill.Controls.Add(this.label3);
			resources.ApplyResources(this.grpJambSill, "grpJambSill");
			this.grpJambSill.Name = "grpJambSill";
			// 
			// numConstructionThickness
			// 
			this.numConstructionThickness.BackColor = System.Drawing.Color.Transparent;
			this.numConstructionThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numConstructionThickness, "numConstructionThickness");
			this.numConstructionThickness.MaxValue = 1000;
			this.numConstructionThickness.MinValue = -1000;
			this.numConstructionThickness.Name = "numConstructionThickness";
			this.numConstructionThickness.Value = 0.15;
			this.numConstructionThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numConstructionThickness.ValueChanged += new System.EventHandler(this.cstThickness_ValueChanged);
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// numJambSillHeightBE
			// 
			this.numJambSillHeightBE.BackColor = System.Drawing.Color.Transparent;
			this.numJambSillHeightBE.DecimalPlaces = -4;
			resources.ApplyResources(this.numJambSillHeightBE, "numJambSillHeightBE");
			this.numJambSillHeightBE.MaxValue = 1000;
			this.numJambSillHeightBE.MinValue = -1000;
			this.numJambSillHeightBE.Name = "numJambSillHeightBE";
			this.numJambSillHeightBE.Value = 0.15;
			this.numJambSillHeightBE.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numJambSillHeightBE.ValueChanged += new System.EventHandler(this.cstHeightBE_ValueChanged);
			// 
			// numJambSillHeight
			// 
			this.numJambSillHeight.BackColor = System.Drawing.Color.Transparent;
			this.numJambSillHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numJambSillHeight, "numJambSillHeight");
			this.numJambSillHeight.MaxValue = 1000;
			this.numJambSillHeight.MinValue = -1000;
			this.numJambSillHeight.Name = "numJambSillHeight";
			this.numJambSillHeight.Value = 0.15;
			this.numJambSillHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numJambSillHeight.ValueChanged += new System.EventHandler(this.cstHeight_ValueChanged);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// sketchStatic
			// 
			this.sketchStatic.BackColor = System.Drawing.Color.White;
			this.sketchStatic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.sketchStatic, "sketchStatic");
			this.sketchStatic.InitialImage = null;
			this.sketchStatic.Name = "sketchStatic";
			this.sketchStatic.TabStop = false;
			// 
			// JampSillPropertiesPage
			// 
			this.Controls.Add(this.sketchStatic);
			this.Controls.Add(this.grpJambSill);
			this.Controls.Add(this.grpEaves);
			this.Controls.Add(this.grpJambWall);
			this.Name = "JampSillPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.Layout += new System.Windows.Forms.LayoutEventHandler(this.JampSillPropertiesPage_Layout);
			((System.ComponentModel.ISupportInitialize)(this.grpJambWall)).EndInit();
			this.grpJambWall.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numParapetWallHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambWallDistance)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpEaves)).EndInit();
			this.grpEaves.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpJambSill)).EndInit();
			this.grpJambSill.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numConstructionThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambSillHeightBE)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambSillHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		
		/// <summary>
		/// Completes the control setup that the constructor skipped for pre-initialized pages.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent_();
		}
	}
}
