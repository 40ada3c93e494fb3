/*
 * Owner-draws a menu item with the shared colors kept on CustomMenu. The framework calls
 * OnMeasureItem before OnDrawItem: measuring builds the shortcut label and stores the item height
 * in the static selectionHeight, which DrawIcon and DrawCheckmark use for vertical centering, so
 * every item draws with the last measured height. Drawing then layers background, icon or
 * checkmark, and separator or text, each painting over the one before.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace CustomControls
{
	public class CustomMenuItem : MenuItem
	{
		#region instances declaring
		private Bitmap icon = null;
		/// <summary>
		/// Built by OnMeasureItem and read by OnDrawItem.
		/// </summary>
		private string shortcuttext = "";

		private static int iconWidth = SystemInformation.SmallIconSize.Width;
		private static int iconHeight = SystemInformation.SmallIconSize.Height;
		/// <summary>
		/// Width of the left margin strip; icons and checkmarks are centered in it.
		/// </summary>
		private static int leftMarginWidth = iconWidth + 5;
		private static int selectionHeight;
		#endregion

		#region properties and static methods
		public CustomMenuItem()
		{
			this.OwnerDraw = true;
		}
		
		public Bitmap Icon
		{
			get { return icon; }
			set { icon = value; }
		}
		#endregion

		#region	public methods
		public void DrawIcon( Graphics g, Image icon, Rectangle bounds, bool selected, bool enabled, bool ischecked )
		{
			int y, x;

			// Centers the icon in the measured item height and in the left margin; an item height
			// of 23 and an icon of 16 give a 3-pixel offset.
			y = bounds.Top + ( selectionHeight - iconWidth ) / 2;
			x = bounds.Left + ( leftMarginWidth - iconWidth ) / 2;

			if ( !enabled )	
				ControlPaint.DrawImageDisabled( g, icon, x, y, SystemColors.HighlightText );	
			else if ( selected )
			{
				// A black silhouette at the normal spot, with the icon drawn one pixel above it,
				// makes the selected icon look raised.
				ControlPaint.DrawImageDisabled( g, icon, x, y, Color.Black );
				g.DrawImage( icon, x, y - 1 );	
			}
			else
				g.DrawImage( icon, x, y );	
		}
		public void DrawCheckmark( Graphics g, Rectangle bounds, bool selected )
		{
			int y, x;
			y = bounds.Top + ( selectionHeight - iconHeight ) / 2;
			x = bounds.Left + ( leftMarginWidth - iconWidth ) / 2;

			ControlPaint.DrawMenuGlyph( g, new Rectangle( x + 1, y, iconWidth, iconWidth ), MenuGlyph.Checkmark );
			using ( Pen p = new Pen( CustomMenu.selectionbordercolor ) ) g.DrawRectangle( p, x, y, iconWidth, iconWidth );
		}
		
		public void DrawMenuText( Graphics g, Rectangle bounds, string text, string shortcut, bool enabled, bool toplevel, DrawItemState state )
		{
			int l, textWidth, x, y;
			Brush tb;
			StringFormat fmt = new StringFormat();
			
			
			fmt.HotkeyPrefix = ( ( state & DrawItemState.NoAccelerator ) > 0 ? 
				System.Drawing.Text.HotkeyPrefix.Hide : System.Drawing.Text.HotkeyPrefix.Show );
			
			if ( toplevel )
			{
				// Top-level items drop their first ampersand, so no mnemonic underline shows and
				// centering uses the visible width.
				l= text.IndexOf( "&" );
				if ( l != -1 ) text= text.Remove( l, 1 );
			}
			
			textWidth = (int)g.MeasureString( text, SystemInformation.MenuFont ).Width;
			
			// Top-level text is centered: an item width of 60 and a text width of 40 put it at
			// Left + 10.
			x = ( toplevel ? bounds.Left + ( bounds.Width - textWidth ) / 2 : bounds.Left + iconWidth + 10 );
			y = 4; if ( toplevel ) y = 2;
			y = bounds.Top + y;
			tb = null;
			if ( !enabled ) tb= new SolidBrush( Color.FromArgb( 120, SystemColors.MenuText ) );
			else tb= new SolidBrush( Color.Black );
			g.DrawString( text, SystemInformation.MenuFont, tb, x, y, fmt );
			
			if (!toplevel)
			{
				// Right-to-left layout makes the shortcut end at the given x, right-aligning it 10
				// pixels inside the item width.
				fmt.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
				g.DrawString( shortcut, SystemInformation.MenuFont, tb, bounds.Width - 10, y, fmt );
			}
			tb.Dispose();
			fmt.Dispose();
		}
		
		public void DrawSeparator(Graphics g, Rectangle bounds)
		{
			int y = bounds.Y + bounds.Height/2;
			using (Pen p = new Pen(SystemColors.ControlDark)) g.DrawLine(p, bounds.X + iconWidth + 7, y, bounds.X + bounds.Width - 2, y);
		}
		
		public void DrawBackground( Graphics g, Rectangle bounds, DrawItemState state, bool toplevel, bool hasicon, bool enabled )
		{
			bool selected = (state & DrawItemState.Selected) > 0;
			
			// Hot-lit but unselected top-level items skip the open-bottomed top-level box and take
			// the enabled branch below.
			if( ( state & DrawItemState.Selected ) > 0 || ( state & DrawItemState.HotLight ) > 0 )
			{
				if ( toplevel && selected )
				{			
					bounds.Inflate( -1, 0 );		
					using ( Brush br = new SolidBrush( CustomMenu.toplevelbackgroundcolor ) ) g.FillRectangle( br, bounds );
					ControlPaint.DrawBorder3D( g, bounds.Left, bounds.Top, bounds.Width, bounds.Height, Border3DStyle.Flat, Border3DSide.Left | Border3DSide.Top | Border3DSide.Right );
				}
			
				else 
					if (enabled == true)
					{
						if ( CustomMenu.selectiongradient )	
						{
							Rectangle r = new Rectangle( bounds.X,
								bounds.Y,
								bounds.Width - 1,
								bounds.Height - 1 );

							LinearGradientBrush b = 
								new LinearGradientBrush( 
								r, 
								CustomMenu.selectiongradientstart, 
								CustomMenu.selectiongradientend, 
								CustomMenu.selectiongradientangle );
							g.FillRectangle( b, bounds );
							b.Dispose();
						}
						else
						{
							using ( Brush br = new SolidBrush( CustomMenu.selectioncolor ) ) g.FillRectangle( br, bounds );
						}

						// Subtracting 1 from width and height keeps the outline inside bounds,
						// since DrawRectangle covers one pixel more than its size.
						using ( Pen p = new Pen( CustomMenu.selectionbordercolor ) )
						g.DrawRectangle( 
							p, 
							bounds.X, 
							bounds.Y, 
							bounds.Width - 1, 
							bounds.Height - 1 );
					}
					else
					{
						using ( Brush br = new SolidBrush( CustomMenu.leftmargincolor ) ) g.FillRectangle( br, bounds );

						// Shifting bounds past the margin lets the second fill leave the strip in
						// LeftMarginColor.
						bounds.X += leftMarginWidth;
						bounds.Width -= leftMarginWidth;

						using ( Brush br = new SolidBrush( CustomMenu.backgroundcolor ) ) g.FillRectangle( br, bounds );
					}
			}
			else
			{
				if(toplevel == false)
				{
					using ( Brush br = new SolidBrush( CustomMenu.leftmargincolor ) ) g.FillRectangle( br, bounds );

					bounds.X += leftMarginWidth;
					bounds.Width -= leftMarginWidth;

					using ( Brush br = new SolidBrush( CustomMenu.backgroundcolor ) ) g.FillRectangle( br, bounds );
				}
				else
				{
					using ( Brush br = new SolidBrush( CustomMenu.toplevelbackgroundcolor ) ) g.FillRectangle( br, bounds );
				}
			}
		}

		#endregion

		#region overrides
		protected override void OnMeasureItem( MeasureItemEventArgs e )
		{
			base.OnMeasureItem( e );
			shortcuttext = "";
			if ( Shortcut != Shortcut.None )
			{
				string s = "";
				// Shortcut values are Keys combinations: modifier flags sit above the low byte and
				// the key code within it. Ctrl+Shift+F5 gives "Ctrl+Shift+F5" via F5 - F1 + 1 = 5,
				// and Keys.S gives "S".
				int sc = ( int )Shortcut;
				int key = sc & 0xFF;

				if ( ( sc & ( int )Keys.Control ) > 0 ) s += "Ctrl+";
				if ( ( sc & ( int )Keys.Shift ) > 0 ) s += "Shift+";
				if ( ( sc & ( int )Keys.Alt ) > 0 ) s += "Alt+";
				if ( key >= ( int )Keys.F1 && key <= ( int )Keys.F12 ) 
					s += "F" + ( key - ( int )Keys.F1 + 1 ); 
				else
					if ( key == ( int )Keys.Delete )
					{
						s += "Del";
					}
					else
					{
						s += char.IsLetterOrDigit( (char)key ) ? ((char)key).ToString() : ((Keys)key).ToString();
					}
				shortcuttext = s;
			}

			// Any item whose text is exactly "-" is a separator with a fixed 8-pixel slot, and it
			// leaves selectionHeight unchanged.
			if ( Text == "-" )
			{
				e.ItemHeight = 8;
				e.ItemWidth = 4;
			}
			else
			{
				// Top-level means the parent is the main menu itself.
				bool toplevel = Parent == Parent.GetMainMenu();
				string shortcut = shortcuttext;
				if ( toplevel )
				{
					shortcut = "";
				}
				int width = ( int )e.Graphics.MeasureString( Text + shortcut, SystemInformation.MenuFont ).Width;
				int extraHeight = 4;
				e.ItemHeight = SystemInformation.MenuHeight + extraHeight;

				// Drop-down width adds 50 pixels with a 160 floor: a measured width of 130 gives
				// 180, and 90 gives 160.
				if ( toplevel )e.ItemWidth = width - 5;
				else e.ItemWidth = Math.Max( 160, width + 50 );
				selectionHeight = e.ItemHeight;
			}
		}
		
		protected override void OnDrawItem( DrawItemEventArgs e )
		{
			base.OnDrawItem( e );
			
			Graphics g = e.Graphics;
			Rectangle bounds = e.Bounds;
			bool selected = ( e.State & DrawItemState.Selected ) > 0;
			bool toplevel = Parent == Parent.GetMainMenu();
			bool hasicon = ( Icon != null );
			
			DrawBackground( g, bounds, e.State, toplevel, hasicon, Enabled );
			
			// Checked items that have an icon show only the icon.
			if ( !hasicon ) 
			{
				if ( Checked ) DrawCheckmark( g, bounds, selected );
			}
			else DrawIcon( g, Icon, bounds, selected, this.Enabled, this.Checked );
			if (this.Text == "-")
			{
				DrawSeparator(g, bounds);
			}
			else
			{
				DrawMenuText( g, bounds, Text, shortcuttext, this.Enabled, toplevel, e.State );

				// Only a top-level item titled exactly "Help" gets this extra fill, painted after
				// its text from 30 pixels inside its left edge to 520 pixels past its right edge.
				if ( toplevel && Text == "Help" )
				{
					bounds.X += 30;
					bounds.Width += 490;
					using ( Brush br = new SolidBrush( CustomMenu.backgroundcolor ) ) g.FillRectangle( br, bounds );
				}

			}
		}
		#endregion

	}
}
