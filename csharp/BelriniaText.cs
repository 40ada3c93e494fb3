/*
 * A fixed-height text input made of a left image, a panel holding a TextBox, and a right image
 * placed side by side. The constructor sizes the control to the left image's height and lays out
 * the parts, and Text reads and writes the inner TextBox.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

#endregion

namespace CustomControls {
    public partial class BelriniaText : UserControl
    {
        private PictureBox leftPicture;
        private PictureBox rightPicture;
        public TextBox myTextBox;
        private Panel textPanel;
        private Int32 state;

        [DllImport("user32.dll")]
        public static extern UInt32 SetWindowLong(IntPtr hWnd, Int32 nIndex, UInt32 dwNewLong);

        public BelriniaText() {
            // This call is required by the Windows Form Designer.
            DoubleBuffered = true;
            InitializeComponent();
            Height = leftPicture.Height;
            MinimumSize = new Size(leftPicture.Width + rightPicture.Width + 10, leftPicture.Height);
            MaximumSize = new Size(500, leftPicture.Height);

            leftPicture.Location = new Point(0, 0);
            textPanel.Location = new Point(leftPicture.Width, 0);
            // The panel takes the width left between the two images, computed once here: Width 200
            // with 10-pixel images gives 180, so the right image sits at x 190.
            textPanel.Width = Width - (leftPicture.Width + rightPicture.Width);
            rightPicture.Location = new Point(leftPicture.Width + textPanel.Width, 0);
            myTextBox.Location = new Point(1, 5);
            myTextBox.Width = textPanel.Width - 1;
        }

        //Properties
        public new String Text {
            get { return myTextBox.Text; }
            set { myTextBox.Text = value; }
        }

        public event KeyEventHandler KeyDown;
    }
}
