namespace CustomControls
{
    #region Using Directives

    using element.controls;
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    #endregion

    public partial class BelriniaListView : UserControl
    {
        private IContainer components;

        public CRViewListView myListView;
        private Panel listPanel;
        private CustomScrollbar vScrollBar;
        private HScrollbar hScrollBar;

        //---------------------
        //    Scrollbar API
        //---------------------
        private const Int32 WM_HSCROLL = 276;
        private const Int32 WM_VSCROLL = 277;
        private const Int32 LVM_FIRST = 4096;
        private const Int32 LVM_SCROLL = 4116;
        // http://www.pinvoke.net/default.aspx/Enums/ScrollBarCommands.html
        private const Int32 SB_LINELEFT = 0;
        private const Int32 SB_LINERIGHT = 1;
        private const Int32 SB_PAGELEFT = 2;
        private const Int32 SB_PAGERIGHT = 3;
        private const Int32 SB_THUMBPOSITION = 4;
        private const Int32 SB_THUMBTRACK = 5;
        private const Int32 SB_LEFT = 6;
        private const Int32 SB_RIGHT = 7;
        private const Int32 SB_ENDSCROLL = 8;
        // http://www.pinvoke.net/default.aspx/Enums.ScrollInfo
        private const Int32 SIF_TRACKPOS = 0x10;
        private const Int32 SIF_RANGE = 0x1;
        private const Int32 SIF_POS = 0x4;
        private const Int32 SIF_PAGE = 0x2;
        private const Int32 SIF_ALL = SIF_RANGE | SIF_PAGE | SIF_POS | SIF_TRACKPOS;
        // http://www.pinvoke.net/default.aspx/Enums.SetScrollbarParms
        public const Int32 WS_VSCROLL = 0x200000;
        public const Int32 WS_HSCROLL = 0x100000;
    
    

    [Category("Action")]
        public event ScrollEventHandler Scrolled;

        [DllImport("user32.dll", SetLastError = true)]
        private static extern Int32 GetScrollInfo(IntPtr hwnd,
                                                  Int32 fnBar,
                                                  ref ListViewScrollBarInfo lpsi);

        [DllImport("user32.dll", SetLastError = true)]
        private static extern Int32 SetScrollInfo(IntPtr hwnd, Int32 fnBar, ref ListViewScrollBarInfo lpsi,
                                                  Boolean bRedraw);

        [DllImport("user32.dll", SetLastError = true)]
        private static extern Int32 SetScrollPos(IntPtr hwnd, Int32 fnBar, Int32 nPos, Boolean bRedraw);

        [DllImport("user32.dll", SetLastError = true)]
        private static extern Int32 PostMessageA(IntPtr hwnd, Int32 wMsg, Int32 wParam, Int32 lParam);

        [DllImport("user32.dll", SetLastError = true)]
        private static extern Int32 SendMessage(IntPtr hwnd, Int32 wMsg, Int32 wParam, Int32 lParam);

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private struct ListViewScrollBarInfo
        {
            public Int32 cbSize;
            public Int32 fMask;
            public Int32 nMin;
            public Int32 nMax;
            public Int32 nPage;
            public Int32 nPos;
            public Int32 nTrackPos;
        }

        //---------------------
        //    Window Style API
        //---------------------
        [DllImport("user32.dll")]
        public static extern UInt32 GetWindowLong(IntPtr hWnd,
                                                  Int32 nIndex);

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            sizeTree();
        }

        private void FolderTreeview_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void FolderTreeview_AfterExpand(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void FolderTreeview_LayoutChanged(object sender, EventArgs e)
        {
            sizeTree();
        }

        //Properties
        public override ContextMenuStrip ContextMenuStrip
        {
            get { return myListView.ContextMenuStrip; }
            set { myListView.ContextMenuStrip = value; }
        }

        public new IntPtr Handle
        {
            get { return myListView.Handle; }
        }

        public bool LabelEdit
        {
            get { return myListView.LabelEdit; }
            set { myListView.LabelEdit = value; }
        }

        public ImageList LargeImageList
        {
            get { return myListView.LargeImageList; }
            set { myListView.LargeImageList = value; }
        }

        public ImageList SmallImageList
        {
            get { return myListView.SmallImageList; }
            set { myListView.SmallImageList = value; }
        }

        public ListView.ColumnHeaderCollection Columns
        {
            get { return myListView.Columns; }
        }

        public int VirtualListSize
        {
            get { return myListView.VirtualListSize; }
            set { myListView.VirtualListSize = value; }
        }

        public bool VirtualMode
        {
            get { return myListView.VirtualMode; }
            set { myListView.VirtualMode = value; }
        }

        public ListView.ListViewItemCollection Items
        {
            get { return myListView.Items; }
        }

        public View View
        {
            get { return myListView.View; }
        }

        public ListView.SelectedIndexCollection SelectedIndices
        {
            get { return myListView.SelectedIndices; }
        }

        public bool CheckBoxes
        {
            get { return myListView.CheckBoxes; }
            set { myListView.CheckBoxes = value; }
        }

        public bool UseCompatibleStateImageBehavior
        {
            get { return myListView.UseCompatibleStateImageBehavior; }
            set { myListView.UseCompatibleStateImageBehavior = value; }
        }


        public bool OwnerDraw
        {
            get { return myListView.OwnerDraw; }
            set { myListView.OwnerDraw = value; }
        }


        public ListViewAlignment Alignment
        {
            get { return myListView.Alignment; }
            set
            {
                myListView.Alignment = value;
            }
        }

        public event DrawListViewItemEventHandler DrawItem;

        public event EventHandler ItemActivate;

        public event ItemDragEventHandler ItemDrag;

        public event DrawListViewColumnHeaderEventHandler DrawColumnHeader;

        public event MouseEventHandler MouseDown;

        public event MouseEventHandler MouseUp;

        public event LabelEditEventHandler AfterLabelEdit;

        public BelriniaListView()
        {
            InitializeComponent();

            //Default values
            myListView.PicSize = new Size(138, 122);
            myListView.FullRowSelect = true;
            myListView.LabelEdit = true;

            myListView.ReViewStateChanged += myListView_ReViewStateChanged;
            myListView.ViewFolderPathChange += myListView_ViewFolderPathChange;
            myListView.KeyPress += myListView_KeyPress;
        }

        private void myListView_KeyPress(object sender, KeyPressEventArgs e)
        {
            sizeTree();
        }

        private void myListView_ViewFolderPathChange(object sender, EventArgs e)
        {
            sizeTree();
        }

        private void myListView_ReViewStateChanged(object sender, EventArgs e)
        {
            sizeTree();
        }

        protected virtual void OnColumnClick(ColumnClickEventArgs e)
        {
        }

        protected virtual void OnRetrieveVirtualItem(RetrieveVirtualItemEventArgs e)
        {
        }

        protected virtual void OnCacheVirtualItems(CacheVirtualItemsEventArgs e)
        {
        }

        public ListViewItem GetItemAt(int x, int y)
        {
            return myListView.GetItemAt(x, y);
        }

        //Map the events to allow the UserControl to respond to the ListView events

        private void myListView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            OnColumnClick(e);
        }

        private void myListView_RetrieveVirtualItem(object sender, RetrieveVirtualItemEventArgs e)
        {
            OnRetrieveVirtualItem(e);
        }

        private void myListView_CacheVirtualItems(object sender, CacheVirtualItemsEventArgs e)
        {
            OnCacheVirtualItems(e);
        }

        private void FocusListView(object sender, EventArgs e)
        {
            myListView.Focus();
        }

        private void myListView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
        }

        private void OnChildLayoutChanged(object sender, EventArgs e)
        {
            sizeTree();
        }

        private void OnChildSizeChanged(object sender, EventArgs e)
        {
            sizeTree();
        }
    }

    //Sorts the items in a listview control
    internal partial class ListViewItemComparer : IComparer
    {
        private int sortColumn;

        public ListViewItemComparer()
        {
            sortColumn = 0;
        }

        public ListViewItemComparer(Int32 column)
        {
            sortColumn = column;
        }
    }
}
