/*
 * A drop-down button whose popup is a 480x480 yield map, created on the first opening and reused
 * after that. Picking a spot with a non-zero yield stores the range midpoint in SolarYield, hides
 * the map's tooltip, closes the popup and raises SolarYieldChanged. Popup opening and closing are
 * passed on as PopupOpening and PopupClosed, and all three events carry null event arguments.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.PlugIns.SolarPlants
{
	[ToolboxItem( true )]
	[DefaultEvent( "SolarYieldChanged" )]
	public class SolarYieldDropDownButton : DropDownSplitButton
	{
		public SolarYieldDropDownButton() : base()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The popup map control; it is null until the first drop-down, so Locale only stores its
		/// value until then and the value is applied when the map is created.
		/// </summary>
		private SolarMapControl toolTip;
		private Double value;
		private String locale = "DE";

		[Description( "Occurs when the popup control is opening." )]
		public event EventHandler PopupOpening;
		[Description( "Occurs after the popup control has been closed." )]
		public event EventHandler PopupClosed;
		[Description( "Occurs when the user clicks on the picture and so changes the 'SolarYield' property." )]
		public event EventHandler SolarYieldChanged;

		protected override void ShowDropDown()
		{
			if ( controlContainer == null )
			{
				toolTip = new SolarMapControl();
				toolTip.Size = new Size(480, 480);
				toolTip.Locale = locale;
				toolTip.SolarYieldPicked += SolarToolTip_SolarYieldPicked;
				ControlContainer = new DropDownControlContainer( toolTip );
				if ( controlContainer != null )
				{
					controlContainer.ShowItemToolTips = true;
					controlContainer.Opening += ControlContainer_Opening;
					controlContainer.Closed += ControlContainer_Closed;
				}
			}
			base.ShowDropDown();
		}

		private void SolarToolTip_SolarYieldPicked( Object sender, SolarYieldEventArgs e )
		{
			value = e.SolarYield.Mid();
			if ( Util.NearZero( value ) )
			{
				return;
			}
			// The tooltip is hidden first so that it does not stay on screen after the popup
			// closes.
			toolTip.ClosingControl();
			controlContainer.Close();
			OnSolarYieldChanged( sender, e );
		}

		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public Double SolarYield
		{
			get
			{
				return value;
			}
			set
			{
				// Storing a value here raises no event; SolarYieldChanged fires only after a pick
				// on the map.
				this.value = value;
			}
		}

		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public String Locale
		{
			get
			{
				return locale;
			}
			set
			{
				if ( !locale.Equals( value ) )
				{
					locale = value;
					if ( toolTip != null )
					{
						toolTip.Locale = locale;
					}
				}
			}
		}

		private void ControlContainer_Opening( Object sender, CancelEventArgs e )
		{
			if ( PopupOpening != null )
			{
				PopupOpening( this, null );
			}
		}

		private void ControlContainer_Closed( Object sender, ToolStripDropDownClosedEventArgs e )
		{
			if ( PopupClosed != null )
			{
				PopupClosed( this, null );
			}
		}

		private void OnSolarYieldChanged( Object sender, EventArgs e )
		{
			if ( SolarYieldChanged != null )
			{
				SolarYieldChanged( this, null );
			}
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Torvolio.PlugIns.SolarPlants.SolarYieldDropDownButton));
			SuspendLayout();
			FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
			FlatAppearance.BorderSize = 0;
			FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control;
			FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control;
			resources.ApplyResources(this, "$this");
			SplitButton = false;
			ResumeLayout(false);
		}
	}
}
