/*
 * Owner-draws one fixed-height row per LicenseComponentListBoxItem: a highlight or white
 * background, the item image, name, version and description, and at the right either a checkbox or
 * a colored license status line. Clicking a row flips the selected item's checked flag and
 * repaints. The flag only shows when ShowCheckBoxes is true. The three fonts are created once in
 * the constructor and reused by every OnDrawItem call. Dispose releases them and the items'
 * images, and runs that cleanup at most once.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.Windows.Forms;

namespace Torvolio.CyCore.Licensing {
	/// <summary>
	/// List box to show licensing information and whether to use these components.
	/// </summary>
	public class LicenseComponentListBox : ListBox {
		private Font myLargeFont;
		private Font mySmallFont;
		private Font mySmallBoldFont;
		private bool myShowCheckBoxes;
		private bool myIsDisposed;

		/// <summary>
		/// Fixed row height in pixels. ItemHeight always reports this value, and the image, text
		/// and checkbox offsets below are laid out to fit inside it.
		/// </summary>
		private const int c_DrawItemHeight = 48;
		private const int c_Margin = 8;
		/// <summary>
		/// Horizontal start of all three text lines, leaving room for the item image drawn at
		/// c_Margin.
		/// </summary>
		private const int c_TextOffsetX = 48;
		private const int c_TextOffsetY = 28;
		/// <summary>
		/// Checkbox position, measured back from the row's right edge and down from its top.
		/// </summary>
		private const int c_PointOffsetX = 20;
		private const int c_PointOffsetY = 20;

		/// <summary>
		/// Constructor.
		/// </summary>
		public LicenseComponentListBox() {
			// With owner drawing, the list box calls OnDrawItem for each visible row instead of
			// painting item text itself.
			this.DrawMode = DrawMode.OwnerDrawFixed;
			
			myLargeFont = new Font(A.PP.L(126274), 12, FontStyle.Bold, GraphicsUnit.Point);
			mySmallFont = new Font(A.PP.L(126274),  8, FontStyle.Regular, GraphicsUnit.Point);
			mySmallBoldFont = new Font(A.PP.L(126274),  8, FontStyle.Bold, GraphicsUnit.Point);
			}
		
		/// <summary>
		/// Dispose of managed resources.
		/// </summary>
		/// <param name="disposing">Whether we are disposing.</param>
		protected override void Dispose(bool disposing) {
			try {
				// The flag makes repeated Dispose calls skip the font and item cleanup while still
				// reaching base.Dispose.
				if(!myIsDisposed) {
					if(disposing) {
						if(myLargeFont != null) {myLargeFont.Dispose(); myLargeFont = null;}
						if(mySmallFont != null) {mySmallFont.Dispose(); mySmallFont = null;}
						if(mySmallBoldFont != null) {mySmallBoldFont.Dispose(); mySmallBoldFont = null;}
						
						// Each list entry owns an image, which is released here; entries of other
						// types are skipped.
						foreach(object item in this.Items) {
							LicenseComponentListBoxItem componentItem = item as LicenseComponentListBoxItem;
							if(componentItem != null)
								componentItem.Dispose();
							}
						}
										
					myIsDisposed = true;
					}
				}
			finally {
				// Placed in finally so the base control is released even if disposing a font or
				// item throws.
				base.Dispose(disposing);
				}
			}

#region "Properties"
		/// <summary>
		/// Determines whether checkboxes will be shown instead of licensing information.
		/// </summary>
		[DefaultValue(false)]
		[Description("Indicating whether to show checkboxes instead of licensing information.")]
		[Browsable(true)]
		public bool ShowCheckBoxes {
			get {return(myShowCheckBoxes);}
			set {myShowCheckBoxes = value;}
			}
#endregion
		
		/// <summary>
		/// Get/set the height of each item.
		/// </summary>
		public override int ItemHeight {
			// The getter ignores what the setter passes to the base, so callers always read
			// c_DrawItemHeight.
			get {return(c_DrawItemHeight);}
			set {base.ItemHeight = value;}
			}
		
		/// <summary>
		/// Overriden.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnClick(EventArgs e) {
			base.OnClick(e);
			
			LicenseComponentListBoxItem selectedItem = this.SelectedItem as LicenseComponentListBoxItem;
			if(selectedItem != null) {
				// Toggled on any click on a row, whether or not checkboxes are shown; Refresh
				// repaints so the new state appears at once.
				selectedItem.ItemChecked = !selectedItem.ItemChecked;
				this.Refresh();
				}
			}
		
		/// <summary>
		/// Draw item at index.
		/// </summary>
		/// <param name="e">Event args.</param>
		protected override void OnDrawItem(DrawItemEventArgs e) {
			Graphics g = e.Graphics;
			// Index is -1 when there is nothing to draw, so both bounds checks keep the Items
			// access in range.
			if(e.Index >= 0) {
				if(e.Index < this.Items.Count) {
					LicenseComponentListBoxItem item = this.Items[e.Index] as LicenseComponentListBoxItem;
					if(item == null)
						return;
					
					bool selected  = (((e.State & DrawItemState.Selected) == DrawItemState.Selected));
					// A row counts as disabled only when its dialog interface exists and reports
					// DisabledLicense. Disabled rows get no selection gradient and gray text.
					bool enabled = true;
					if(item.LicenseComponentDlg != null)
						if(item.LicenseComponentDlg.DisabledLicense)
							enabled = false;

					Brush brush;
					// This brush is created per row and disposed at the end of the method. The
					// Brushes.* text brushes are shared system brushes and are not disposed.
					if(selected && enabled)
						brush = new LinearGradientBrush(e.Bounds, Color.FromArgb(217, 226, 234), Color.FromArgb(184, 200, 216), LinearGradientMode.Vertical);
					else
						brush = new SolidBrush(Color.White);
					g.FillRectangle(brush, e.Bounds);
					
					g.DrawImage(item.ItemImage, c_Margin, e.Bounds.Top + c_Margin);
					SizeF nameSize = g.MeasureString(item.ItemName, myLargeFont);
					SizeF versionSize = g.MeasureString(item.ItemVersion, mySmallFont);

					Brush textBrush;
					if(item.LicenseComponentDlg != null) {
						if(item.LicenseComponentDlg.DisabledLicense)
							textBrush = Brushes.Gray;
						else
							textBrush = Brushes.Black;
						}
					else
						textBrush = Brushes.Black;
					
					g.DrawString(item.ItemName, myLargeFont, textBrush, c_TextOffsetX, e.Bounds.Top + 5);
					
					// Draws the version 5 pixels right of the name and lowers it by the height
					// difference so both texts share a bottom edge. For example, a 20 px name and
					// a 13 px version put the version at row top + 12.
					g.DrawString(item.ItemVersion, mySmallFont, textBrush, c_TextOffsetX + nameSize.Width + 5, e.Bounds.Top + 5 + (nameSize.Height - versionSize.Height));
					
					g.DrawString(item.ItemDescription, mySmallFont, textBrush, c_TextOffsetX, e.Bounds.Top + c_TextOffsetY);
					
					if(myShowCheckBoxes) {
						// For example, a row spanning x 0 to 300 with top 96 gets its checkbox at
						// (280, 116).
						Point checkBoxPos = new Point(e.Bounds.Right- c_PointOffsetX, e.Bounds.Top + c_PointOffsetY);
						System.Windows.Forms.VisualStyles.CheckBoxState style;

						if(item.ItemChecked) {
							if(selected)
								style = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedHot;
							else
								style = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
							}
						else {
							if(selected)
								style = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedHot;
							else
								style = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
							}
						
						CheckBoxRenderer.DrawCheckBox(g, checkBoxPos, style);
						}
					else {
						if(item.LicenseComponent != null) {
							string         trialString;
							System.Drawing.Brush brush1;

							// Demo and viewer editions show a fixed text in blue whatever the
							// component's own license. Only other editions look at IsLicensed and
							// TrialDaysLeft.
							if(Application.Version.IsDemo) {
								StringBuilder licenceString = new StringBuilder(ResourceHelper.GetString("LicencingText"));
								licenceString.Append(Environment.NewLine);
								trialString = licenceString.ToString();
								brush1 = Brushes.Blue;
								}
							else if(Application.Version.IsViewer)	
							{
								StringBuilder licenceString = new StringBuilder(ResourceHelper.GetString("LicencingText8"));
								licenceString.Append(Environment.NewLine);
								trialString = licenceString.ToString();
								brush1 = Brushes.Blue;
							} else {
								// A licensed component with fewer than 15 days left gets an orange
								// countdown, and one with 15 or more gets the green text. Anything
								// else, including an unlicensed component or zero or negative
								// days, falls to the orange branch below.
								if(item.LicenseComponent.IsLicensed && item.LicenseComponent.TrialDaysLeft > 0) {
									if(item.LicenseComponent.TrialDaysLeft < 15)	{
										StringBuilder licenceString = new StringBuilder(ResourceHelper.GetString("LicencingText2"));
										licenceString.Append(Environment.NewLine);
										int trialDaysLeft   = Math.Abs(item.LicenseComponent.TrialDaysLeft);
										// A count of exactly one uses a separate resource string
										// instead of the formatted count.
										if(trialDaysLeft == 1)
											licenceString.Append(ResourceHelper.GetString("LicencingDisclaimerText"));
										else
											licenceString.Append(string.Format(ResourceHelper.GetString("LicencingLocalizedString"), trialDaysLeft));
										
										trialString = licenceString.ToString();
										brush1 = Brushes.Orange;
									}
									else {
										trialString = ResourceHelper.GetString("LicencingText3") ;
										brush1 = Brushes.Green;
									}
								}
								else {
									StringBuilder licenceString = new StringBuilder(ResourceHelper.GetString("LicencingText1"));
									licenceString.Append(Environment.NewLine);
									// The value is formatted unchanged, so zero or negative counts
									// appear as they are.
									int trialDaysLeft   = item.LicenseComponent.TrialDaysLeft;
									if(trialDaysLeft == 1)
										licenceString.Append(ResourceHelper.GetString("LicencingDisclaimerText"));
									else
										licenceString.Append(string.Format(ResourceHelper.GetString("LicencingLocalizedString"), trialDaysLeft));
									
									trialString = licenceString.ToString();
									brush1 = Brushes.Orange;
								}
							}
							
							// A disabled component's status is gray, whichever branch chose the
							// color.
							if(item.LicenseComponentDlg != null) {
								if(item.LicenseComponentDlg.DisabledLicense)
									brush1 = Brushes.Gray;
								}
							
							if(!String.IsNullOrEmpty(trialString) && brush1 != null) {
								StringFormat format1 = new StringFormat();
								format1.Alignment = StringAlignment.Far;
								format1.LineAlignment = StringAlignment.Near;
								// Far alignment right-aligns the status inside the full row width,
								// 5 pixels below the top, level with the name line.
								Rectangle rect = new Rectangle(e.Bounds.Left, e.Bounds.Top + 5, e.Bounds.Width , e.Bounds.Height -5);

								g.DrawString(trialString, mySmallBoldFont, brush1, rect, format1);
								}
							}
						}
					
					// Reached only for drawn rows; the early return for a non-item entry comes
					// before the brush exists.
					brush.Dispose();
					}
				}
			}
		}
	}
