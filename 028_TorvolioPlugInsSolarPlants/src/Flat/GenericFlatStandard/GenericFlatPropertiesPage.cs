/*
 * Edits a GenericFlatProperties object, which describes a flat-roof solar module field, through a
 * WinForms dialog page. The page covers the module catalog file, its dimensions, peak power,
 * orientation, slope, stand and clamps. UpdateDialogData copies values in both directions: true
 * writes control values into the properties, and false loads the properties into the controls. The
 * selector, combo and editor handlers change the properties, call CalcStandDistance, reload the
 * controls and raise OnDialogPageChanged. The inherited updatingDialogData flag is their shared
 * guard: code sets it while filling controls, so the change events this causes return early
 * instead of re-entering.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
	#region Class GenericFlatPropertiesPage
	public class GenericFlatPropertiesPage : CyUserDialogPage
	{
		#region Fields
		/// <summary>
		/// Designer container; Dispose releases it only on explicit disposal and only when it was
		/// created.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblPeakPower;
		private Torvolio.CyGUI.Controls.CatalogFileSelector catalogFileSelector;
		private System.Windows.Forms.Label lblFile;
		private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;
		private Torvolio.CyGUI.Controls.NumericEditor numPeakPower;
		private System.Windows.Forms.Label lblDepth;
		private Torvolio.CyGUI.Controls.NumericEditor numDepth;
		private Torvolio.CyGUI.Controls.NumericEditor numHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numWidth;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.GroupBox grpElement;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// Item index and eModulOrientation are cast into each other, so the item order must follow
		/// the enum's numeric order.
		/// </summary>
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboMounting;
		private System.Windows.Forms.Label lbStand;
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboStand;
		private System.Windows.Forms.Label lblProfileH;
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboProfileH;
		private Torvolio.CyGUI.Controls.NumericEditor numDistanceBetween;
		private System.Windows.Forms.Label lbDistanceBetween;
		private System.Windows.Forms.GroupBox boxStand;
		/// <summary>
		/// Mirrors StandOnTheEnds; horizontal orientation forces it off and disabled.
		/// </summary>
		private System.Windows.Forms.CheckBox cBStandBetweenModul;
		private Torvolio.CyGUI.Controls.NumericEditor numStandDistance;
		private System.Windows.Forms.Label lbStandDistance;
		private System.Windows.Forms.GroupBox boxProfil;
		/// <summary>
		/// Field size editors are display-only (Editable is false in the designer) and are only
		/// ever loaded from FieldSize.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor numFieldX;
		private System.Windows.Forms.Label lbFieldX;
		private Torvolio.CyGUI.Controls.NumericEditor numFieldY;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.GroupBox boxFieldSize;
		private System.Windows.Forms.GroupBox groupBox2;
		private Torvolio.CyGUI.Controls.NumericEditor numProjHeight;
		private System.Windows.Forms.Label lbProjHeight;
		private System.Windows.Forms.CheckBox cbShaddowDistAuto;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.Label label2;
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboEndClamps;
		private System.Windows.Forms.Label lblClamps;
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboMidClamps;
		private System.Windows.Forms.CheckBox chkOt;
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.Label label4;
		/// <summary>
		/// Holds the slope in radians while GenericFlatProperties.ModuleSlope is stored in degrees;
		/// both transfer directions convert.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor numModuleSlope;
		private System.Windows.Forms.Label lblModuleSlope;
		#endregion

		#region Constructor, Destructor
		public GenericFlatPropertiesPage()
		{
			// Only builds controls and wires their events; no data is shown until OnInitDialogPage
			// and UpdateDialogData(false) run.
			InitializeComponent();
		}

		#region Method override Dispose()
		/// <summary>
		/// Освобождение ресурсов, занятых компонентами
		/// </summary>
		/// <param name="disposing">disposing = true, иначе false</param>
		protected override void Dispose( bool disposing ) 
		{
			if( disposing && components != null ) 
				components.Dispose();

			base.Dispose( disposing );
		}
		#endregion
		#endregion



		#region Private Methods
		#region Method SetComboBoxOrientationData()
		private void SetComboBoxOrientationData()
		{
			// The previous flag value is restored in finally rather than cleared, so a caller that
			// already set the guard keeps it after this returns.
			bool oldValue = this.updatingDialogData;
			this.updatingDialogData = true;

			try
			{
				GenericFlatProperties prop = this.Data as GenericFlatProperties;
				if (prop == null)
					return;

				cboMounting.Items.Clear();
				cboMounting.Items.Add(Resources.Strings.strHorizontalMounting);
				cboMounting.Items.Add(Resources.Strings.strVerticalMounting);

				cboMounting.SelectedIndex = (int)prop.ModuleOrientation;

				// Cleared regardless of orientation; UpdateDialogData(false) enables it again for
				// vertical modules.
				cBStandBetweenModul.Checked = false;
				cBStandBetweenModul.Enabled = false;
			}
			catch { }
			finally
			{
				this.updatingDialogData = oldValue;
			}
		}
		#endregion
		#region Method SetComboBoxStandData()
		private void SetComboBoxStandData()
		{
			bool oldValue = this.updatingDialogData;
			this.updatingDialogData = true;

			try
			{
				GenericFlatProperties prop = this.Data as GenericFlatProperties;
				if (prop == null)
					return;

				// Replaces the designer entries with a single stand entry for the current
				// orientation, so index 0 is always the selection.
				cboStand.Items.Clear();

				if (prop.ModuleOrientation == Flat.FlatBase.eModulOrientation.horizontal)
				{
					cboStand.Items.Add(Resources.Strings.strDefaultStandHori);
					cboStand.SelectedIndex = 0;
				}
				else
				{
					cboStand.Items.Add(Resources.Strings.strStandVert);
					cboStand.SelectedIndex = 0;
				}
			}
			catch { }
			finally
			{
				this.updatingDialogData = oldValue;
			}
		}
		#endregion
		#region Method SetComboBoxProfilData()
		private void SetComboBoxProfilData()
		{
			bool oldValue = this.updatingDialogData;
			this.updatingDialogData = true;

			try
			{
				GenericFlatProperties prop = this.Data as GenericFlatProperties;
				if (prop == null)
					return;

				// Whatever StandOnTheEnds and the orientation are, every branch adds the default
				// profile entry and the selection ends at index 0.
				cboProfileH.Items.Clear();

				if (prop.StandOnTheEnds)
				{
					cboProfileH.Items.Add(Resources.Strings.strDefaultProfile);
					cboProfileH.SelectedIndex = 0;
				}
				else
				{
					cboProfileH.Items.Add(Resources.Strings.strDefaultProfile);
					cboProfileH.SelectedIndex = 0;
				}

				switch (prop.ModuleOrientation)
				{
					case Flat.FlatBase.eModulOrientation.horizontal:
						cboProfileH.Items.Add(Resources.Strings.strDefaultProfile);
						cboProfileH.SelectedIndex = 0;
						break;

					case Flat.FlatBase.eModulOrientation.vertical:
						cboProfileH.Items.Add(Resources.Strings.strDefaultProfile);
						cboProfileH.SelectedIndex = 0;
						break;
				}
			}
			catch { }
			finally
			{
				this.updatingDialogData = oldValue;
			}
		}
		#endregion
		#region Method SetClampComobox()
		/// <summary>
		/// Rebuilds both clamp combos from the catalog article whose name equals the module file
		/// name without extension; for example, a ModuleFile of Panels\M1.cyg is matched as M1.
		/// Each combo receives only the article's first clamp. Passing true also checks chkOt.
		/// </summary>
		private void SetClampComobox(bool b)
		{
			GenericFlatProperties prop = this.Data as GenericFlatProperties;

			this.updatingDialogData = true;

			// Set while the guard is raised, so ClampsChanged returns without notifying the
			// dialog.
			if(b == true)chkOt.Checked = true;
			ModuleArticle art = PartsListHandler.Panels.Find(ae => ae.ArticleName == Path.GetFileNameWithoutExtension(prop.ModuleFile));
			if (art != null)
			{
				if (art.MidClamps.Count > 0)
				{
					// DataSource is cleared first because a WinForms ComboBox rejects changes to
					// Items while it is data-bound.
					cboMidClamps.DataSource = null;
					cboMidClamps.Items.Clear();
					cboMidClamps.Items.Add( art.MidClamps[0] );
					// After Clear nothing is selected, so this selects the single added clamp; the
					// resulting SelectedIndexChanged is suppressed by the guard.
					if (cboMidClamps.SelectedItem == null)
						cboMidClamps.SelectedIndex = 0;
				}

				if (art.EndClamps.Count > 0)
				{
					cboEndClamps.DataSource = null;
					cboEndClamps.Items.Clear();
					cboEndClamps.Items.Add( art.EndClamps[0] );
					if (cboEndClamps.SelectedItem == null)
						cboEndClamps.SelectedIndex = 0;
				}
			}

			this.updatingDialogData = false;
		}
		#endregion


		#region Method OnFinishingDialogPage()
		protected override void OnFinishingDialogPage( object sender, CyFinishDialogEventArgs e )
		{
			this.updateEditorGrid();

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			// On finish, the text shown by the catalog selector becomes the module name.
			if (prop != null)
				prop.ModuleName = catalogFileSelector.Text;
		}
		#endregion
		#region Method OnInitDialogPage()
		/// <summary>
		/// Инициализация вкладки диалога. 
		/// Здесь производится инициализация вкладки диалога, 
		/// управляющие элементы которой привязывается к соответствующим свойствам в объекте editingDlgData
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected override void OnInitDialogPage( object sender, CyInitDialogEventArgs e )
		{
			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if (prop != null)
			{
				// Dimensions and slope can be edited only for data where IsNewVersion is set.
				this.catalogFileSelector.DisplayFilter = prop.ModulesDisplayFilter;
				numWidth.Enabled = prop.IsNewVersion;
				numDepth.Enabled = prop.IsNewVersion;
				numHeight.Enabled = prop.IsNewVersion;

				numModuleSlope.Enabled = prop.IsNewVersion;
				numModuleSlope.MinValue = prop.ParentSlope;
				// The upper bound is 89 degrees converted to radians, matching the radian value
				// the slope editor holds.
				numModuleSlope.MaxValue = Torvolio.CyMath.Util.DegreesToRadians(89);
			}

			// Stand distance is recalculated before the orientation, stand, profile and clamp
			// lists are built, and all of that happens before the base page initialisation runs.
			prop.CalcStandDistance(false);
			this.SetComboBoxOrientationData();
			this.SetComboBoxStandData();
			this.SetComboBoxProfilData();
			this.SetClampComobox(true);

			base.OnInitDialogPage( sender, e );
		}
		#endregion
		#region Method UpdateDialogData()
		/// <summary>
		/// Заполнение/распечатка данных
		/// </summary>
		/// <param name="updateDialogData">
		/// updateDialogData = true	- заполнение данных
		/// updateDialogData = false - распечатка данных
		/// </param>
		/// <returns>
		/// результат заполнения данных (UpdateDialogDataResult)
		/// </returns>
		protected override UpdateDialogDataResult UpdateDialogData( bool updateDialogData )
		{
			// A nested call made while a transfer is running returns unchanged instead of
			// overwriting values halfway through.
			if( updatingDialogData )
				return UpdateDialogDataResult.unchanged; 

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return UpdateDialogDataResult.incompatibleObject;

			// The guard stays up for the whole transfer, so the control setters below do not
			// trigger handlers that would write partial values back.
			updatingDialogData = true;
			UpdateDialogDataResult result;

			if( updateDialogData )
			{	
				//-------------------------------------------------------------------------
				// Заполнение => Объект свойств
				//-------------------------------------------------------------------------

				SolarAreaProperties p = (from object r in this.Data.DialogDataObjects
										 where r is SolarAreaProperties
										 select r)
										.FirstOrDefault() as SolarAreaProperties;
				// The name goes to the first SolarAreaProperties among the dialog data objects;
				// when there is none, the text is not stored.
				if (p != null)
					p.ObjectName = textBox1.Text;

				prop.Width  = numWidth.Value;
				prop.Height = numHeight.Value;
				prop.Depth  = numDepth.Value;

				prop.ShadowDistAuto = cbShaddowDistAuto.Checked;
				prop.ObjectFile = this.catalogFileSelector.File;
				prop.PeakPower = numPeakPower.Value;

				prop.ModuleDistance = numDistanceBetween.Value;
				// The editor works in radians; for example, 0.5236 rad is stored as 30 degrees.
				prop.ModuleSlope = Util.RadiansToDegrees(numModuleSlope.Value);

				// When the catalog article for the current module has mid clamps, its first end
				// and mid clamps replace the combo choices. An article with only end clamps, or no
				// matching article, falls to the combos instead.
				string name = Path.GetFileNameWithoutExtension(prop.ModuleFile);
				ModuleArticle art = PartsListHandler.Panels.Find( ae => ae.ArticleName == name );
				if (art != null && art.MidClamps.Count > 0)
				{
					if (art.EndClamps.Count > 0)
						prop.EndClampId = art.EndClamps[0];

					if (art.MidClamps.Count > 0)
						prop.MidClampId = art.MidClamps[0];
				}
				else
				{
					// A selection that is not a MountingClampItem leaves the stored identifier
					// unchanged.
					MountingClampItem clmp = cboMidClamps.SelectedItem as MountingClampItem;
					if (clmp != null)
						prop.MidClampId = clmp.Identifier;

					clmp = cboEndClamps.SelectedItem as MountingClampItem;
					if (clmp != null)
						prop.EndClampId = clmp.Identifier;
				}

				result = UpdateDialogDataResult.updated;
			}
			else
			{
				//-------------------------------------------------------------------------
				// Распечатка => Объект свойств
				//-------------------------------------------------------------------------
				
				if (prop.ModuleOrientation == Flat.FlatBase.eModulOrientation.horizontal)
				{
					// Horizontal forces the checkbox off and disables it; vertical only enables
					// it. In both cases Checked is set from StandOnTheEnds further down.
					this.cBStandBetweenModul.Checked = false;
					this.cBStandBetweenModul.Enabled = false;
				}
				else
					this.cBStandBetweenModul.Enabled = true;


				SolarAreaProperties p = (from object r in this.Data.DialogDataObjects
										 where r is SolarAreaProperties
										 select r)
										.FirstOrDefault() as SolarAreaProperties;
				if (p != null)
					textBox1.Text = p.ObjectName;

				numWidth.Value = prop.Width;
				numHeight.Value = prop.Height;
				numDepth.Value = prop.Depth;

				cbShaddowDistAuto.Checked = prop.ShadowDistAuto;
				numDistanceBetween.Value = prop.ModuleDistance;
				cBStandBetweenModul.Checked = prop.StandOnTheEnds;
				numStandDistance.Value = prop.StandDistance;
				// Field size and projection height are shown here but never written back.
				numFieldX.Value = prop.FieldSize.x;
				numFieldY.Value = prop.FieldSize.y;
				catalogFileSelector.File = prop.ObjectFile;
				numPeakPower.Value = prop.PeakPower;
				numProjHeight.Value = prop.ModulProjectionHeight;
				numModuleSlope.Value = Util.DegreesToRadians(prop.ModuleSlope);

				// Passing false rebuilds the clamp lists without touching chkOt.
				SetClampComobox(false);

				result = UpdateDialogDataResult.loaded;
			}

			// These states are applied after either direction: stand distance can be typed only
			// while stands are not on the ends.
			numDistanceBetween.Editable = true;
			numStandDistance.Editable = !prop.StandOnTheEnds;

			// Peak power is editable only for the SolarPanel panel type.
			lblPeakPower.Enabled = (prop.PanelType == BaseRoofPanelProperties.RoofPanelType.SolarPanel);
			numPeakPower.Enabled = (prop.PanelType == BaseRoofPanelProperties.RoofPanelType.SolarPanel);

			if (prop.PdfChunk != btnPDF.PdfChunk)
				btnPDF.PdfChunk = prop.PdfChunk;

			// With automatic shadow distance, the row distance is three times the projection
			// height, rounded to a whole number; for example, 0.84 gives 2.52, which is sent as 3.
			if (prop.ShadowDistAuto)
				Flat.Flex.SolarModulRowProperties.FireRowDistanceChanged(Math.Round(prop.ModulProjectionHeight * 3), new EventArgs());

			// The early returns above never raised the guard, so only this path has to clear it.
			updatingDialogData = false;
			return result;
		}
		#endregion



		#region Method OnStandBetweenChanged()
		/// <summary>
		/// Unchecking resets StandDistance to 1.02, the upper limit OnStandDistChanged allows. The
		/// profile list is then rebuilt, the distance recalculated and the controls reloaded.
		/// </summary>
		private void OnStandBetweenChanged( object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return;

			prop.StandOnTheEnds = cBStandBetweenModul.Checked;
			if (cBStandBetweenModul.Checked == false)
				prop.StandDistance = 1.02;

			this.SetComboBoxProfilData();
			prop.CalcStandDistance(false);

			UpdateDialogData( false );
			OnDialogPageChanged( this, null );
		}
		#endregion
		#region Method OnClampsChanged()
		private void OnClampsChanged( object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			updateEditorGrid();
		}
		#endregion
		#region Method OnStandComboSelectionChanged()
		/// <summary>
		/// Chooses the stand file by orientation; for vertical, index 1 selects the second file and
		/// any other index selects VerticalPedestal. The row distance sent here is not rounded, so
		/// 0.84 gives 2.52.
		/// </summary>
		private void OnStandComboSelectionChanged( System.Object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return;
			
			switch (prop.ModuleOrientation)
			{
				case Flat.FlatBase.eModulOrientation.horizontal: prop.StandFile = @"Pedestal.cyg"; break;
				case Flat.FlatBase.eModulOrientation.vertical:
					if (cboStand.SelectedIndex != 1)
						prop.StandFile = @"VerticalPedestal.cyg";
					else prop.StandFile = @"259_588_30.cyg";

					break;
			}

			prop.CalcStandDistance(false);
			UpdateDialogData( false );
			OnDialogPageChanged( this, null );

			if (prop.ShadowDistAuto)
				Flat.Flex.SolarModulRowProperties.FireRowDistanceChanged(prop.ModulProjectionHeight * 3, new EventArgs());
		}
		#endregion
		#region Method OnMountingComboSelectionChanged()
		/// <summary>
		/// The combo index, cast to the enum, is the newly chosen orientation despite the local's
		/// name; when it equals the stored one, only the page-changed notice is raised.
		/// </summary>
		private void OnMountingComboSelectionChanged( System.Object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return;

			Flat.FlatBase.eModulOrientation oldValue = (Flat.FlatBase.eModulOrientation)this.cboMounting.SelectedIndex;
			if( oldValue != prop.ModuleOrientation )
			{
				if (oldValue == Flat.FlatBase.eModulOrientation.horizontal)
				{
					prop.StandFile = @"Pedestal.cyg";
					cBStandBetweenModul.Checked = false;
					cBStandBetweenModul.Enabled = false;

				}
				else
				{
					prop.StandFile = @"VerticalPedestal.cyg";
					cBStandBetweenModul.Enabled = true;
				}

				// For data without IsNewVersion, the stand file and checkbox change but the stored
				// orientation does not.
				if (prop.IsNewVersion) prop.ModuleOrientation = (Flat.FlatBase.eModulOrientation)this.cboMounting.SelectedIndex;

				// The controls are reloaded before the stand and profile lists, which are then
				// rebuilt for the new orientation.
				prop.CalcStandDistance(false);
				UpdateDialogData( false );
				SetComboBoxStandData();
				this.SetComboBoxProfilData();
			}

			OnDialogPageChanged( this, null );
		}
		#endregion
		#region Method OnFileChanged()
		/// <summary>
		/// A null e keeps the current file and only recalculates from it; otherwise the selector's
		/// file and its ToString text are stored.
		/// </summary>
		private void OnFileChanged( object sender, FileChangedEventArgs e )
		{
			if( updatingDialogData ) return; 

			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return;

			if (e != null)
			{
				prop.ObjectFile = e.FileName;
				prop.ModuleName = sender.ToString();
			}

			// The scene node is taken after CalcStandDistance(true) has loaded the selected module.
			// What follows reads panel data and article sizes from that node.
			prop.CalcStandDistance(true);
			ISceneNode newObject = prop.SolarModule;

			UpdateDialogData( false );

			if (newObject != null)
			{
				// Panel type always comes from the contour chunk, but peak power is copied from it
				// only when a sender is present.
				BaseRoofPanelContour contour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(newObject);
				if (contour != null)
				{
					prop.PanelType = contour.PanelType;
					if (sender != null)
					{
						prop.PeakPower = contour.PeakPower;
						numPeakPower.Value = prop.PeakPower;
					}
				}

				// Article sizes are matched by scene node name. Setting these editors raises
				// SomePPValueChanged, which notifies the dialog because the guard is down again
				// after UpdateDialogData.
				ModuleArticle art = PartsListHandler.Panels.Find(ae => ae.ArticleName == newObject.Name);
				if (art != null)
				{
					if (contour == null) numPeakPower.Value = art.NominalPower;
					numWidth.Value = art.Length;
					numHeight.Value = art.Height;
					numDepth.Value = art.Depth;
				}

				numPeakPower.Value = prop.PeakPower;
				(this.Data as Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPanelProperties).UpdateObjectFileInfoFromSceneNode(newObject);
			}

			OnDialogPageChanged( this, null );

			if (prop.ShadowDistAuto)
				Flat.Flex.SolarModulRowProperties.FireRowDistanceChanged(prop.ModulProjectionHeight * 3, new EventArgs());

			// Clamp lists are rebuilt last, for the newly loaded module.
			SetClampComobox(false);
		}
		#endregion
		#region Method ClampsChanged()
		/// <summary>
		/// Wired to chkOt. SetInvariableVariables has no body, so the visible effect is the
		/// page-changed notice.
		/// </summary>
		private void ClampsChanged( object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			SetInvariableVariables();
			OnDialogPageChanged( sender, e );
		}
		#endregion
		#region Method SetInvariableVariables()
		private void SetInvariableVariables()
		{
		}
		#endregion

		/// <summary>
		/// Shared handler for most editors, the name box, the shadow checkbox and the end clamp
		/// combo. It only notifies the dialog; the values reach the properties in
		/// UpdateDialogData(true).
		/// </summary>
		private void SomePPValueChanged( object sender, System.EventArgs e )
		{
			if( updatingDialogData ) return; 

			OnDialogPageChanged( sender, e );
		}

		#region Method updateEditorGrid()
		private void updateEditorGrid()
		{
		}
		#endregion

		#region Method OnStandDistChanged()
		/// <summary>
		/// Keeps the stand distance between 0.1 and 1.02 while stands are not on the ends: 1.5
		/// becomes 1.02, 0.05 becomes 0.1, and 0.6 is stored as entered. Writing the clamped value
		/// into the editor re-enters this handler, which then passes the range test. The handler
		/// has no guard check, so it also runs during UpdateDialogData(false), where the closing
		/// UpdateDialogData(true) returns unchanged.
		/// </summary>
		private void OnStandDistChanged( object sender, System.EventArgs e )
		{
			GenericFlatProperties prop = this.Data as GenericFlatProperties;
			if( prop == null )
				return;

			if ((prop.StandOnTheEnds == false) && numStandDistance.Value > 1.02)
			{
				this.numStandDistance.Value = 1.02;
				prop.StandDistance = 1.02;
			}
			else 	if ((prop.StandOnTheEnds == false) && numStandDistance.Value < 0.1)
			{
				this.numStandDistance.Value = 0.1;
				prop.StandDistance = 0.1;
			}

			if ((prop.StandOnTheEnds == false) && numStandDistance.Value <= 1.02 && numStandDistance.Value >= 0.1)
				prop.StandDistance = numStandDistance.Value;

			// Copies every control value into the properties, not only the stand distance.
			UpdateDialogData(true);
		}
		#endregion
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Designer layout. Its event wiring decides which handlers run: the catalog selector,
		/// mounting combo, stand checkbox, stand distance, chkOt and the shared value handler are
		/// connected here, while cboStand, cboProfileH and cboMidClamps get no handler.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GenericFlatPropertiesPage));
			this.lblPeakPower = new System.Windows.Forms.Label();
			this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.lblFile = new System.Windows.Forms.Label();
			this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
			this.numPeakPower = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblDepth = new System.Windows.Forms.Label();
			this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpElement = new System.Windows.Forms.GroupBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.numDistanceBetween = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbDistanceBetween = new System.Windows.Forms.Label();
			this.cboMounting = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.lbStand = new System.Windows.Forms.Label();
			this.cboStand = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.lblProfileH = new System.Windows.Forms.Label();
			this.cboProfileH = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.boxStand = new System.Windows.Forms.GroupBox();
			this.cBStandBetweenModul = new System.Windows.Forms.CheckBox();
			this.numStandDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbStandDistance = new System.Windows.Forms.Label();
			this.boxProfil = new System.Windows.Forms.GroupBox();
			this.numFieldX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbFieldX = new System.Windows.Forms.Label();
			this.numFieldY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label3 = new System.Windows.Forms.Label();
			this.boxFieldSize = new System.Windows.Forms.GroupBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.cbShaddowDistAuto = new System.Windows.Forms.CheckBox();
			this.numProjHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbProjHeight = new System.Windows.Forms.Label();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.chkOt = new System.Windows.Forms.CheckBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cboEndClamps = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.lblClamps = new System.Windows.Forms.Label();
			this.cboMidClamps = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.numModuleSlope = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblModuleSlope = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			this.grpElement.SuspendLayout();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceBetween)).BeginInit();
			this.boxStand.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numStandDistance)).BeginInit();
			this.boxProfil.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numFieldX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numFieldY)).BeginInit();
			this.boxFieldSize.SuspendLayout();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numProjHeight)).BeginInit();
			this.groupBox3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numModuleSlope)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// lblPeakPower
			// 
			resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
			this.lblPeakPower.Name = "lblPeakPower";
			// 
			// catalogFileSelector
			// 
			this.catalogFileSelector.Category = (Torvolio.CyGUI.Controls.CatalogCategoryType)8;
			this.catalogFileSelector.DisplayFilter = null;
			resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
			this.catalogFileSelector.Name = "catalogFileSelector";
			this.catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnFileChanged);
			this.catalogFileSelector.SplitButton = false;
			// 
			// lblFile
			// 
			resources.ApplyResources(this.lblFile, "lblFile");
			this.lblFile.Name = "lblFile";
			// 
			// btnPDF
			// 
			resources.ApplyResources(this.btnPDF, "btnPDF");
			this.btnPDF.Name = "btnPDF";
			// 
			// numPeakPower
			// 
			this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
			this.numPeakPower.LabelWidth = 40;
			resources.ApplyResources(this.numPeakPower, "numPeakPower");
			this.numPeakPower.MaxValue = 10000D;
			this.numPeakPower.Name = "numPeakPower";
			this.numPeakPower.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numPeakPower.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)13;
			// 
			// lblDepth
			// 
			resources.ApplyResources(this.lblDepth, "lblDepth");
			this.lblDepth.Name = "lblDepth";
			// 
			// numDepth
			// 
			this.numDepth.BackColor = System.Drawing.Color.Transparent;
			this.numDepth.LabelWidth = 40;
			resources.ApplyResources(this.numDepth, "edtDepth");
			this.numDepth.Name = "edtDepth";
			this.numDepth.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numDepth.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			this.numHeight.LabelWidth = 40;
			resources.ApplyResources(this.numHeight, "edtHeight");
			this.numHeight.Name = "edtHeight";
			this.numHeight.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numHeight.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			this.numWidth.LabelWidth = 40;
			resources.ApplyResources(this.numWidth, "edtWidth");
			this.numWidth.Name = "edtWidth";
			this.numWidth.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numWidth.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// grpElement
			// 
			this.grpElement.Controls.Add(this.lblDepth);
			this.grpElement.Controls.Add(this.lblPeakPower);
			this.grpElement.Controls.Add(this.numDepth);
			this.grpElement.Controls.Add(this.numPeakPower);
			this.grpElement.Controls.Add(this.numHeight);
			this.grpElement.Controls.Add(this.catalogFileSelector);
			this.grpElement.Controls.Add(this.numWidth);
			this.grpElement.Controls.Add(this.lblFile);
			this.grpElement.Controls.Add(this.lblHeight);
			this.grpElement.Controls.Add(this.btnPDF);
			this.grpElement.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpElement, "grpElement");
			this.grpElement.Name = "grpElement";
			this.grpElement.TabStop = false;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.numModuleSlope);
			this.groupBox1.Controls.Add(this.lblModuleSlope);
			this.groupBox1.Controls.Add(this.numDistanceBetween);
			this.groupBox1.Controls.Add(this.lbDistanceBetween);
			this.groupBox1.Controls.Add(this.cboMounting);
			this.groupBox1.Controls.Add(this.label1);
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// numDistanceBetween
			// 
			this.numDistanceBetween.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceBetween.LabelWidth = 24;
			resources.ApplyResources(this.numDistanceBetween, "numDistanceBetween");
			this.numDistanceBetween.Name = "numDistanceBetween";
			this.numDistanceBetween.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numDistanceBetween.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// lbDistanceBetween
			// 
			resources.ApplyResources(this.lbDistanceBetween, "lbDistanceBetween");
			this.lbDistanceBetween.Name = "lbDistanceBetween";
			// 
			// cboMounting
			// 
			this.cboMounting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMounting.FormattingEnabled = true;
			this.cboMounting.Items.AddRange(new object[] {
			resources.GetString("cboMounting.Items"),
			resources.GetString("cboMounting.Items1")});
			resources.ApplyResources(this.cboMounting, "cboMounting");
			this.cboMounting.Name = "cboMounting";
			this.cboMounting.SelectedIndexChanged += new System.EventHandler(this.OnMountingComboSelectionChanged);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// lbStand
			// 
			resources.ApplyResources(this.lbStand, "lbStand");
			this.lbStand.Name = "lbStand";
			// 
			// cboStand
			// 
			this.cboStand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboStand.FormattingEnabled = true;
			this.cboStand.Items.AddRange(new object[] {
			resources.GetString("cboStand.Items"),
			resources.GetString("cboStand.Items1"),
			resources.GetString("cboStand.Items2")});
			resources.ApplyResources(this.cboStand, "cboStand");
			this.cboStand.Name = "cboStand";
			// 
			// lblProfileH
			// 
			resources.ApplyResources(this.lblProfileH, "lblProfileH");
			this.lblProfileH.Name = "lblProfileH";
			// 
			// cboProfileH
			// 
			this.cboProfileH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboProfileH.FormattingEnabled = true;
			this.cboProfileH.Items.AddRange(new object[] {
			resources.GetString("cboProfileH.Items"),
			resources.GetString("cboProfileH.Items1")});
			resources.ApplyResources(this.cboProfileH, "cboProfileH");
			this.cboProfileH.Name = "cboProfileH";
			// 
			// boxStand
			// 
			this.boxStand.Controls.Add(this.cBStandBetweenModul);
			this.boxStand.Controls.Add(this.numStandDistance);
			this.boxStand.Controls.Add(this.lbStandDistance);
			this.boxStand.Controls.Add(this.lbStand);
			this.boxStand.Controls.Add(this.cboStand);
			resources.ApplyResources(this.boxStand, "boxStand");
			this.boxStand.Name = "boxStand";
			this.boxStand.TabStop = false;
			// 
			// cBStandBetweenModul
			// 
			resources.ApplyResources(this.cBStandBetweenModul, "cBStandBetweenModul");
			this.cBStandBetweenModul.Name = "cBStandBetweenModul";
			this.cBStandBetweenModul.CheckedChanged += new System.EventHandler(this.OnStandBetweenChanged);
			this.cBStandBetweenModul.UseVisualStyleBackColor = true;
			// 
			// numStandDistance
			// 
			this.numStandDistance.BackColor = System.Drawing.Color.Transparent;
			this.numStandDistance.LabelWidth = 24;
			resources.ApplyResources(this.numStandDistance, "numStandDistance");
			this.numStandDistance.Name = "numStandDistance";
			this.numStandDistance.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			this.numStandDistance.ValueChanged += new System.EventHandler(this.OnStandDistChanged);
			// 
			// lbStandDistance
			// 
			resources.ApplyResources(this.lbStandDistance, "lbStandDistance");
			this.lbStandDistance.Name = "lbStandDistance";
			// 
			// boxProfil
			// 
			this.boxProfil.Controls.Add(this.lblProfileH);
			this.boxProfil.Controls.Add(this.cboProfileH);
			resources.ApplyResources(this.boxProfil, "boxProfil");
			this.boxProfil.Name = "boxProfil";
			this.boxProfil.TabStop = false;
			// 
			// numFieldX
			// 
			this.numFieldX.BackColor = System.Drawing.Color.Transparent;
			this.numFieldX.Editable = false;
			this.numFieldX.LabelWidth = 24;
			resources.ApplyResources(this.numFieldX, "numFieldX");
			this.numFieldX.Name = "numFieldX";
			this.numFieldX.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// lbFieldX
			// 
			resources.ApplyResources(this.lbFieldX, "lbFieldX");
			this.lbFieldX.Name = "lbFieldX";
			// 
			// numFieldY
			// 
			this.numFieldY.BackColor = System.Drawing.Color.Transparent;
			this.numFieldY.Editable = false;
			this.numFieldY.LabelWidth = 24;
			resources.ApplyResources(this.numFieldY, "numFieldY");
			this.numFieldY.Name = "numFieldY";
			this.numFieldY.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// boxFieldSize
			// 
			this.boxFieldSize.Controls.Add(this.numFieldY);
			this.boxFieldSize.Controls.Add(this.numFieldX);
			this.boxFieldSize.Controls.Add(this.label3);
			this.boxFieldSize.Controls.Add(this.lbFieldX);
			resources.ApplyResources(this.boxFieldSize, "boxFieldSize");
			this.boxFieldSize.Name = "boxFieldSize";
			this.boxFieldSize.TabStop = false;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.cbShaddowDistAuto);
			this.groupBox2.Controls.Add(this.numProjHeight);
			this.groupBox2.Controls.Add(this.lbProjHeight);
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			// 
			// cbShaddowDistAuto
			// 
			resources.ApplyResources(this.cbShaddowDistAuto, "cbShaddowDistAuto");
			this.cbShaddowDistAuto.Name = "cbShaddowDistAuto";
			this.cbShaddowDistAuto.CheckedChanged += new System.EventHandler(this.SomePPValueChanged);
			this.cbShaddowDistAuto.UseVisualStyleBackColor = true;
			// 
			// numProjHeight
			// 
			this.numProjHeight.BackColor = System.Drawing.Color.Transparent;
			this.numProjHeight.Editable = false;
			this.numProjHeight.LabelWidth = 24;
			resources.ApplyResources(this.numProjHeight, "numProjHeight");
			this.numProjHeight.Name = "numProjHeight";
			this.numProjHeight.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)1;
			// 
			// lbProjHeight
			// 
			resources.ApplyResources(this.lbProjHeight, "lbProjHeight");
			this.lbProjHeight.Name = "lbProjHeight";
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.chkOt);
			this.groupBox3.Controls.Add(this.label2);
			this.groupBox3.Controls.Add(this.cboEndClamps);
			this.groupBox3.Controls.Add(this.lblClamps);
			this.groupBox3.Controls.Add(this.cboMidClamps);
			resources.ApplyResources(this.groupBox3, "groupBox3");
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.TabStop = false;
			// 
			// chkOt
			// 
			resources.ApplyResources(this.chkOt, "chkOt");
			this.chkOt.Name = "chkOt";
			this.chkOt.UseVisualStyleBackColor = true;
			this.chkOt.CheckedChanged += new System.EventHandler(this.ClampsChanged);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// cboEndClamps
			// 
			this.cboEndClamps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboEndClamps.FormattingEnabled = true;
			resources.ApplyResources(this.cboEndClamps, "cboEndClamps");
			this.cboEndClamps.Name = "cboEndClamps";
			this.cboEndClamps.SelectedIndexChanged += new System.EventHandler(this.SomePPValueChanged);
			// 
			// lblClamps
			// 
			resources.ApplyResources(this.lblClamps, "lblClamps");
			this.lblClamps.Name = "lblClamps";
			// 
			// cboMidClamps
			// 
			this.cboMidClamps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMidClamps.FormattingEnabled = true;
			resources.ApplyResources(this.cboMidClamps, "cboMidClamps");
			this.cboMidClamps.Name = "cboMidClamps";
			// 
			// textBox1
			// 
			resources.ApplyResources(this.textBox1, "edtSolarPlantName");
			this.textBox1.Name = "edtSolarPlantName";
			this.textBox1.TextChanged += new System.EventHandler(this.SomePPValueChanged);
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// numModuleSlope
			// 
			this.numModuleSlope.BackColor = System.Drawing.Color.Transparent;
			this.numModuleSlope.LabelWidth = 24;
			resources.ApplyResources(this.numModuleSlope, "numModuleSlope");
			this.numModuleSlope.Name = "numModuleSlope";
			this.numModuleSlope.ValueChanged += new System.EventHandler(this.SomePPValueChanged);
			this.numModuleSlope.ValueType = (Torvolio.CyGUI.Controls.NumericValueType)2;
			// 
			// lblModuleSlope
			// 
			resources.ApplyResources(this.lblModuleSlope, "lblModuleSlope");
			this.lblModuleSlope.Name = "lblModuleSlope";
			// 
			// GenericFlatPropertiesPage
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.textBox1);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.groupBox3);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.boxFieldSize);
			this.Controls.Add(this.boxProfil);
			this.Controls.Add(this.boxStand);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.grpElement);
			this.Name = "GenericFlatPropertiesPage";
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			this.grpElement.ResumeLayout(false);
			this.grpElement.PerformLayout();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceBetween)).EndInit();
			this.boxStand.ResumeLayout(false);
			this.boxStand.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numStandDistance)).EndInit();
			this.boxProfil.ResumeLayout(false);
			this.boxProfil.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numFieldX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numFieldY)).EndInit();
			this.boxFieldSize.ResumeLayout(false);
			this.boxFieldSize.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numProjHeight)).EndInit();
			this.groupBox3.ResumeLayout(false);
			this.groupBox3.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numModuleSlope)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
	#endregion
}
