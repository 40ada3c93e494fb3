/*
 * Lets only certain key codes reach normal text box processing and swallows the rest, beeping on
 * swallowed 258 messages; its designer hides Text in the property grid.
 */
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace CustomControls
{
	[ Designer( typeof( NumbersOnlyTextBoxDesigner ) ) ]
	public class NumbersOnlyTextBox : TextBox
	{
		[ DllImport( "user32.dll" ) ]
			private static extern bool MessageBeep( uint uType );

		protected override bool ProcessKeyEventArgs( ref Message m )
		{
			int key = m.WParam.ToInt32();

			// Passes codes 48 through 57 and 8 on any message, and passes 46 or 35 through 40 only
			// on messages other than 258.
			if ( ( key > 47 && key < 58 ) || 
				( m.Msg != 258 && ( key == 46 || ( key > 34 && key < 41 ) ) ) || key == 8 )   
			{
				return base.ProcessKeyEventArgs( ref m );
			}
			else
			{
				if ( m.Msg == 256 && key == 46 )
				{
					return base.ProcessKeyPreview( ref m );
				}

				if ( m.Msg == 258 )
				{
					MessageBeep( 0 );
				}
				return true;
			}
		}

		internal class NumbersOnlyTextBoxDesigner : ControlDesigner
		{
			protected override void PostFilterProperties( IDictionary properties )
			{
				properties.Remove( "Text" );
			}
		}
	}
}
