#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

#endregion

namespace CustomControls
{
    public partial class BelriniaComboBox : UserControl
    {
        [DllImport("user32.dll")]
        public static extern UInt32 SetWindowLong(IntPtr hWnd, Int32 nIndex, UInt32 dwNewLong);

        [DllImport("user32.dll")]
        public static extern Boolean SendMessage(IntPtr hWnd, Int32 wMsg, Int32 wParam, Int32 lParam);

        private PictureBox leftPicture;
        private PictureBox arrowPicture;
        private Panel comboPanel;
        public ComboBox myComboBox;
        private Int32 state;


        public BelriniaComboBox()
        {
            // This call is required by the Windows Form Designer.
            DoubleBuffered = true;
            InitializeComponent();

            MinimumSize = new Size(leftPicture.Width + arrowPicture.Width + 10, leftPicture.Height);

            MaximumSize = new Size(500, leftPicture.Height);
        }

        //Properties
        public new String Text
        {
            get { return myComboBox.Text; }
            set { myComboBox.Text = value; }
        }

        public ComboBox.ObjectCollection Items
        {
            get { return myComboBox.Items; }
        }

        public event KeyEventHandler KeyDown;

        private void arrowPicture_Click(object sender, EventArgs e)
        {
            myComboBox.DroppedDown = true;
        }

        public event EventHandler ArrowClick;
    }
}
