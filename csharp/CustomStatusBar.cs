/*
 * Hands each owner-drawn panel's painting to its DrawPanel; any other panel type makes the cast
 * throw.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace CustomControls
{
	public class CustomStatusBar : StatusBar
	{
		protected override void OnDrawItem( StatusBarDrawItemEventArgs sbdiea ) 
		{ 
			( ( CustomStatusBarPanel )sbdiea.Panel ).DrawPanel( sbdiea ); 
		} 
	}
}
