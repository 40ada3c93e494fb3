/*
 * Stores the colors and gradient settings that CustomMenuItem reads while painting. Each instance
 * property just wraps a public static field, so a value set through any CustomMenu applies to
 * every menu and item in the process, and the item code reads the fields directly. The ResetX and
 * ShouldSerializeX pairs follow the Windows Forms designer naming pattern: the designer writes a
 * property to code only when it differs from the literal default, and Reset restores that literal.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
namespace CustomControls
{
	public class CustomMenu : MainMenu
	{
		#region Properties
		/// <summary>
		/// This literal is repeated in the Reset and ShouldSerialize methods below; all three must
		/// change together or the designer resets to, or skips, the wrong value.
		/// </summary>
		public static Color toplevelbackgroundcolor = Color.FromArgb( 251, 250, 251 );
		public Color TopLevelBackgroundColor
		{
			get { return toplevelbackgroundcolor; }
			set { toplevelbackgroundcolor = value; }
		}
		public void ResetTopLevelBackgroundColor()
		{
			this.TopLevelBackgroundColor = Color.FromArgb( 251, 250, 251 );
		}
		public bool ShouldSerializeTopLevelBackgroundColor()
		{
			return this.TopLevelBackgroundColor != Color.FromArgb( 251, 250, 251 );
		}

		public static Color backgroundcolor = Color.FromArgb( 251, 250, 251 );
		public Color BackgroundColor
		{
			get { return backgroundcolor; }
			set { backgroundcolor = value; }
		}
		public void ResetBackgroundColor()
		{
			this.BackgroundColor = Color.FromArgb( 251, 250, 251 );
		}
		public bool ShouldSerializeBackgroundColor()
		{
			return this.BackgroundColor != Color.FromArgb( 251, 250, 251 );
		}

		/// <summary>
		/// Fills the left margin strip of drop-down items, behind icons and checkmarks.
		/// </summary>
		public static Color leftmargincolor = Color.FromArgb( 229, 228, 232 );
		public Color LeftMarginColor
		{
			get { return leftmargincolor; }
			set { leftmargincolor = value; }
		}
		public void ResetLeftMarginColor()
		{
			this.LeftMarginColor = Color.FromArgb( 229, 228, 232 );
		}
		public bool ShouldSerializeLeftMarginColor()
		{
			return this.LeftMarginColor != Color.FromArgb( 229, 228, 232 );
		}

		public static Color selectioncolor = Color.FromArgb( 199, 199, 202 );
		public Color SelectionColor
		{
			get { return selectioncolor; }
			set { selectioncolor = value; }
		}
		public void ResetSelectionColor()
		{
			this.SelectionColor = Color.FromArgb( 199, 199, 202 );
		}
		public bool ShouldSerializeSelectionColor()
		{
			return this.SelectionColor != Color.FromArgb( 199, 199, 202 );
		}

		/// <summary>
		/// Also outlines the checkmark box, not only the selection rectangle.
		/// </summary>
		public static Color selectionbordercolor = Color.FromArgb( 178, 180, 191 );
		public Color SelectionBorderColor
		{
			get { return selectionbordercolor; }
			set { selectionbordercolor = value; }
		}
		public void ResetSelectionBorderColor()
		{
			this.SelectionBorderColor = Color.FromArgb( 178, 180, 191 );
		}
		public bool ShouldSerializeSelectionBorderColor()
		{
			return this.SelectionBorderColor != Color.FromArgb( 178, 180, 191 );
		}

		public static Color selectiongradientstart = Color.FromArgb( 251, 250, 251 );
		public Color SelectionGradientStart
		{
			get { return selectiongradientstart; }
			set { selectiongradientstart = value; }
		}
		public void ResetSelectionGradientStart()
		{
			this.SelectionGradientStart = Color.FromArgb( 251, 250, 251 );
		}
		public bool ShouldSerializeSelectionGradientStart()
		{
			return this.SelectionGradientStart != Color.FromArgb( 251, 250, 251 );
		}
		
		public static Color selectiongradientend = Color.FromArgb( 199, 199, 202 );
		public Color SelectionGradientEnd
		{
			get { return selectiongradientend; }
			set { selectiongradientend = value; }
		}
		public void ResetSelectionGradientEnd()
		{
			this.SelectionGradientEnd = Color.FromArgb( 199, 199, 202 );
		}
		public bool ShouldSerializeSelectionGradientEnd()
		{
			return this.SelectionGradientEnd != Color.FromArgb( 199, 199, 202 );
		}

		/// <summary>
		/// Chooses between a gradient fill and a solid SelectionColor fill for enabled highlighted
		/// items.
		/// </summary>
		public static bool selectiongradient = true;
		/// <summary>
		/// These two settings use DefaultValue instead of Reset/ShouldSerialize methods, so the
		/// attribute must match the field initializer.
		/// </summary>
		[DefaultValue( true )]
		public bool SelectionGradient
		{
			get { return selectiongradient; }
			set { selectiongradient = value; }
		}

		/// <summary>
		/// Degrees passed to LinearGradientBrush; 90 runs from SelectionGradientStart at the top to
		/// SelectionGradientEnd at the bottom.
		/// </summary>
		public static System.Single selectiongradientangle = 90.0f;
		[DefaultValue( 90.0f )]
		public System.Single SelectionGradientAngle
		{
			get { return selectiongradientangle; }
			set { selectiongradientangle = value; }
		}

		#endregion
	}
}
