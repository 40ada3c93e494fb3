/*
 * Control designer that overrides nothing, keeping the default designer behaviour.
 */
#region Using Directives

using System.Windows.Forms.Design;
using System.Windows.Forms;

#endregion

namespace CustomControls {
    internal class ScrollbarControlDesigner : ControlDesigner
    {
    }
}
