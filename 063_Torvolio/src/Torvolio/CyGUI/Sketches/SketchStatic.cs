/*
 * Draws a white canvas of labels and ellipses, each tied to a WinForms control, and makes the
 * labels act as click targets for those controls. AddControl hooks the control's Enter and Leave
 * events, stores a SketchItem and invalidates the canvas. OnPaint draws every item and, for text
 * items, writes the measured text size back into the item. GetMarkedItem hit-tests against those
 * stored sizes, so a text item is only hit where it was last painted. A mouse-down on an item
 * focuses its control, whose Enter handler records it as focused so the next paint shows it in
 * red; moving the mouse over an item shows a hand cursor.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Torvolio.CyMath;

namespace Torvolio.CyGUI.Sketches
{
	public class SketchStatic : PictureBox, ISketchStatic, ISketch
	{
		#region Declarations

		/// <summary>
		/// Set by the Enter handler and cleared by the Leave handler; OnPaint compares each item's
		/// control against it to pick the red text colour.
		/// </summary>
		Control focusedControl = null;
		Container components = null;
		// List of all controls, which are linked in the plot
		SketchItemList sketchItemList = new SketchItemList();

		#endregion

		#region SketchStatic

		public SketchStatic()
		{
			InitializeComponent();
		}

		#endregion

		#region Dispose

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region GetMarkedItem

		/// <summary>
		/// Returns the first item, in list order, whose box contains the point, with inclusive
		/// edges. Ellipse items treat Position as the centre, and all other items treat it as the
		/// top-left corner. For example, an ellipse at (100,50) with size (40,20) is hit for x
		/// 80..120 and y 40..60.
		/// </summary>
		private SketchItem GetMarkedItem( int x, int y )
		{
			// Loop through all linked controls
			foreach( SketchItem item in sketchItemList )
			{
				// Items whose text contains this marker are drawn as ellipses, so the hit box has
				// to be centred the same way OnPaint centres them.
				bool centred = item.Text.IndexOf( "#ELLIPSE#" ) >= 0;
				double left = item.Position.x - ( centred ? (int)item.Size.x / 2 : 0 );
				double top = item.Position.y - ( centred ? (int)item.Size.y / 2 : 0 );
				if( x >= left
					&& x <= left + item.Size.x
					&& y >= top
					&& y <= top + item.Size.y )
				{
					return item;
				}
			}

			return null;

		}

		#endregion

		#region ItemCount

		public int ItemCount
		{
			get {return sketchItemList.Count;}
		}

		#endregion

		#region CreateItem

		/// <summary>
		/// Each overload wires the same focus handlers and requests a repaint. Adding the same
		/// control twice subscribes its handlers twice and creates two items.
		/// </summary>
		public void AddControl( Control control, Vector2 position, string text )
		{
			control.Enter += new EventHandler( WhenControlGotFocus );
			control.Leave += new EventHandler( WhenControlLostFocus );

			sketchItemList.Add( new SketchItem( control, position, text ) );
			this.Invalidate();
		}

		public void AddControl(
			Control control,
			Vector2 position,
			string text,
			Font fnt )
		{
			control.Enter += new EventHandler( WhenControlGotFocus );
			control.Leave += new EventHandler( WhenControlLostFocus );

			sketchItemList.Add( new SketchItem( control, position, text, fnt ) );
			this.Invalidate();
		}

		public void AddControl(
			Control control,
			Vector2 position,
			string text,
			Font fnt,
			Color clr )
		{
			control.Enter += new EventHandler( WhenControlGotFocus );
			control.Leave += new EventHandler( WhenControlLostFocus );

			sketchItemList.Add( new SketchItem( control, position, text, fnt, clr ) );
			this.Invalidate();
		}

		/// <summary>
		/// For a text item, the size given here is overwritten by the measured text size on the
		/// next paint; only ellipse items keep it.
		/// </summary>
		public void AddControl(
			Control control,
			Vector2 position,
			Vector2 size,
			string text,
			Color clr )
		{
			control.Enter += new EventHandler( WhenControlGotFocus );
			control.Leave += new EventHandler( WhenControlLostFocus );

			sketchItemList.Add( new SketchItem( control, position, text, size, clr ) );
			this.Invalidate();
		}

		#endregion

		#region Clear

		/// <summary>
		/// Refresh repaints at once, so the removed items disappear before this returns.
		/// </summary>
		public void Clear()
		{
			sketchItemList.Clear();
			this.Refresh();
		}

		#endregion

		#region GetIndex

		/// <summary>
		/// An index past the end gives the first item; with 3 items, index 5 returns item 0. Any
		/// other index goes to the list indexer unchanged.
		/// </summary>
		public SketchItem GetItem( int index )
		{
			int count = sketchItemList.Count - 1;

			// If Index > Count the first Element of List is given back.
			if( index > count )
			{
				return sketchItemList[ 0 ];
			}

			return sketchItemList[ index ];
		}

		#endregion

		#region WhenControlGotFocus

		private void WhenControlGotFocus( object sender, EventArgs e )
		{
			// The sender is always a control, because the handler is only attached to controls
			// passed to AddControl.
			focusedControl = (Control)sender;
			this.Invalidate();
		}

		#endregion

		#region WhenControlLostFocus

		private void WhenControlLostFocus( object sender, EventArgs e )
		{
			// No repaint is requested here, so the red text stays until something invalidates the
			// canvas, such as another item's Enter.
			this.focusedControl = null;
		}

		#endregion

		#region OnPaint

		/// <summary>
		/// Ellipses are filled white and then outlined in the item colour. Text colour is chosen in
		/// this order: the item colour if it is not Transparent, then grey if the control is
		/// disabled, red if it is focused, and blue otherwise.
		/// </summary>
		private void OnPaint( object sender, PaintEventArgs e )
		{
			e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

			//  Loop through all linked controls
			foreach( SketchItem item in sketchItemList )
			{
				if( item.Text.IndexOf( "#ELLIPSE#") >= 0 )
				{
					Rectangle ellipse = new Rectangle();
					// Integer division by 2 centres the box on Position, matching the box
					// GetMarkedItem uses.
					ellipse.X = (int)item.Position.x - (int)item.Size.x / 2;
					ellipse.Y = (int)item.Position.y - (int)item.Size.y / 2;
					ellipse.Width = (int)item.Size.x;
					ellipse.Height = (int)item.Size.y;

					using( Pen pen = new Pen( item.Color ) )
					using( SolidBrush fillBrush = new SolidBrush( Color.White ) )
					{
						e.Graphics.FillEllipse( fillBrush, ellipse );
						e.Graphics.DrawEllipse( pen, ellipse );
					}
				}
				else
				{
					//  Change size of control depending on linked text
					SizeF newSize = e.Graphics.MeasureString( item.Text, item.Font );
					// The stored size is what GetMarkedItem tests against, so hit areas follow the
					// current font and text.
					item.Size = new Vector2( newSize.Width, newSize.Height );

					float x = (float)item.Position.x;
					float y = (float)item.Position.y;

					//  Write linked text to control
					if( item.Color != Color.Transparent )
					{
						// Text is written in control color
						using( SolidBrush colorBrush = new SolidBrush( item.Color ) )
						{
							e.Graphics.DrawString(
								item.Text,
								item.Font,
								colorBrush,
								x,
								y
								);
						}
					}
					else
					{
						// Check, if control is Enabled or Disabled...
						if( item.Control.Enabled == false )
						{
							// ...paint text in grey
							e.Graphics.DrawString(
								item.Text,
								item.Font,
								Brushes.Gray,
								x,
								y );
						}
						else
						{
							// ...check, if control has focus...
							if( item.Control == focusedControl )
							{
								// ... and paint in red
								e.Graphics.DrawString(
									item.Text,
									item.Font,
									Brushes.Red,
									x,
									y);
							}
							else
							{
								// ... otherwise paint in blue
								e.Graphics.DrawString(
									item.Text,
									item.Font,
									Brushes.Blue,
									x,
									y );
							}
						}
					}
				}
			}
		}

		#endregion

		#region WhenMouseDown

		private void WhenMouseDown( object sender, MouseEventArgs e )
		{
			// Lookup for control...
			SketchItem item = GetMarkedItem(
				e.X,
				e.Y );

			// ...if found, give it the focus...
			if( item != null )
			{
				// Focusing the control raises its Enter event, which records it as focused and
				// also invalidates.
				item.Control.Focus();
				this.Invalidate();
			};
		}

		#endregion

		#region WhenMouseMoved

		private void WhenMouseMoved( object sender, MouseEventArgs e )
		{
			//  If Location is over a control...
			if( GetMarkedItem( e.X, e.Y ) != null )
			{
				//  ...change cursor to Hand
				this.Cursor = Cursors.Hand;

			}
			else
			{
				//  otherwise set cursor back to default
				this.Cursor = Cursors.Default;
			}
		}

		#endregion

		#region InitializeComponent

		/// <summary>
		/// Called from the constructor, so painting and mouse handling are wired before any item is
		/// added.
		/// </summary>
		private void InitializeComponent()
		{
			this.BackColor = Color.White;
			this.Paint += new PaintEventHandler( this.OnPaint );
			this.MouseMove += new MouseEventHandler( this.WhenMouseMoved );
			this.MouseDown += new MouseEventHandler( this.WhenMouseDown );
		}

		#endregion

	}
}
