/*
 * A TextBox that hosts a PictureBox, created with the field and added as a child control in the
 * constructor.
 */
namespace CustomControls {
    #region Using Directives

    using System;
    using System.Windows.Forms;

    #endregion

    /// Example TextBox with WM_PRINT of image
    /// 
    public class ImgTextBox : TextBox
    {
        private const Int32 WM_PAINT = 0x000F;
        private const Int32 WM_PRINT = 0x0317;
        private const Int32 PRF_CLIENT = 0x00000004;
        private const Int32 PRF_ERASEBKGND = 0x00000008;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern bool SendMessage(
            IntPtr hWnd,
            int msg,
            IntPtr wParam,
            IntPtr lParam);

        private PictureBox pictureBox = new PictureBox();

        public ImgTextBox() {
            // Docking to Fill keeps the picture covering the text box's client area whenever the
            // text box is resized.
            pictureBox.Dock = DockStyle.Fill;
            Controls.Add(pictureBox);
        }
    }
}
