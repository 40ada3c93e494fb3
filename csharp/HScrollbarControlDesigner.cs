/*
 * Designer that keeps attached controls visible but locked, so they cannot be moved or resized at
 * design time.
 */
#region Using Directives

using System.Windows.Forms.Design;
using System.Windows.Forms;

#endregion

namespace CustomControls {
    internal class HScrollbarControlDesigner : ControlDesigner
    {
        public override SelectionRules SelectionRules {
            get { return SelectionRules.Locked | SelectionRules.Visible; }
        }
    }
}
