/*
 * A ListView that turns on double buffering when constructed, reducing redraw flicker.
 */
namespace CustomControls {
    #region Using Directives

    using System.Windows.Forms;

    #endregion

    public class DoubleBufferListView : ListView
    {
        public DoubleBufferListView() {
            DoubleBuffered = true;
        }
    }
}
