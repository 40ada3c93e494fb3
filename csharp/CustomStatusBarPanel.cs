/*
 * Paints a status bar panel itself: the constructor switches it to owner drawing, CustomStatusBar
 * forwards each draw request to DrawPanel, and DrawPanel fills a background strip, draws the text
 * aligned per Alignment, then outlines the panel.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace CustomControls
{
	public class CustomStatusBarPanel : StatusBarPanel
	{
		/// <summary>
		/// Static, so the color is shared by all panels.
		/// </summary>
		public static Color statusbarpanelbackgroundcolor = Color.FromArgb( 251, 250, 251 );
		public Color StatusBarPanelBackgroundColor
		{
			get { return statusbarpanelbackgroundcolor; }
			set { statusbarpanelbackgroundcolor = value; }
		}
		public void ResetStatusBarPanelBackgroundColor()
		{
			this.StatusBarPanelBackgroundColor = Color.FromArgb( 251, 250, 251 );
		}
		public bool ShouldSerializeStatusBarPanelBackgroundColor()
		{
			return this.StatusBarPanelBackgroundColor != Color.FromArgb( 251, 250, 251 );
		}

		public CustomStatusBarPanel()
		{
			Style = StatusBarPanelStyle.OwnerDraw;
			// The built-in border is turned off because DrawBorder draws its own outline.
			BorderStyle = StatusBarPanelBorderStyle.None;
		}

		protected virtual void DrawBorder( StatusBarDrawItemEventArgs sbdiea )
		{
			sbdiea.Graphics.DrawRectangle( 
				SystemPens.ControlDark,
				new Rectangle( sbdiea.Bounds.X,
					sbdiea.Bounds.Y,
					sbdiea.Bounds.Width - 1,
					sbdiea.Bounds.Height - 1 ) );
		}
		
		public virtual void DrawPanel( StatusBarDrawItemEventArgs sbdiea )
		{
			StringFormat fmt = new StringFormat();
			Graphics g = sbdiea.Graphics;
			switch ( Alignment )
			{
				case HorizontalAlignment.Left:
					fmt.Alignment = StringAlignment.Near;
					break;
				case HorizontalAlignment.Center:
					fmt.Alignment = StringAlignment.Center;
					break;
				case HorizontalAlignment.Right:
					fmt.Alignment = StringAlignment.Far;
					break;
			}
			
			// The strip is one font-height tall and vertically centered: a bounds height of 22 and
			// a font height of 14 give a top of Y + 4 and a height of 14, leaving the rows above
			// and below unfilled.
			RectangleF textArea = new RectangleF(sbdiea.Bounds.X + 1, sbdiea.Bounds.Y + ( sbdiea.Bounds.Height - sbdiea.Font.Height ) / 2,
				sbdiea.Bounds.Width - 2, sbdiea.Bounds.Height - ( sbdiea.Bounds.Height - sbdiea.Font.Height ) );

			using ( Brush b = new SolidBrush( statusbarpanelbackgroundcolor ) ) g.FillRectangle( b, textArea ); 
			g.DrawString( Text, sbdiea.Font, SystemBrushes.ControlText, textArea, fmt );
			DrawBorder( sbdiea );
			fmt.Dispose();
		}
	}
}
