/*
 * Defines WinForms user controls that each wrap an inner ListView or ListBox alongside a panel and
 * two scrollbar controls from the library's own types. The list-view wrappers pass most list-view
 * properties straight through to the inner control, so callers configure the hosted list as if it
 * were the container. Resizing, mouse-up and the handlers named after tree events all call
 * sizeTree, and each wrapper declares the user32 scroll functions and constants that act on the
 * inner control's window. Small ListView and TreeView subclasses turn on double buffering, and one
 * of them also carries drag-and-drop settings and a drag payload class. The picture variant also
 * owns a preview window whose size is set from the screen when the control is built.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using System.IO.Ports;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using BelriniaLibary;

namespace CustomControls
{
    public partial class BelriniaDragListView : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Designer container; by WinForms convention, components added to it are disposed together
        /// with this control.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel PanScroll;
        private CustomScrollbar customScrollbar1;
        private HScrollbar hScrollbar1;
        /// <summary>
        /// Public so outside code can reach the hosted list directly; most wrapper properties below
        /// read and write this instance, so it must be set before any of them are used.
        /// </summary>
        public DragAndDropListView myListView;

        /// <summary>
        /// Empty hook that subclasses can override to react to header clicks;
        /// myListView_ColumnClick forwards the inner list's event here.
        /// </summary>
        protected virtual void OnColumnClick(ColumnClickEventArgs e)
        {
        }
        protected virtual void OnRetrieveVirtualItem(RetrieveVirtualItemEventArgs e)
        {
        }
        protected virtual void OnCacheVirtualItems(CacheVirtualItemsEventArgs e)
        {
        }
        /// <summary>
        /// The point must be in the inner list view's client coordinates, not this container's,
        /// because the lookup goes straight to myListView.
        /// </summary>
        public System.Windows.Forms.ListViewItem GetItemAt(int x, int y)
        {
            return myListView.GetItemAt(x, y);
        }

        /// <summary>
        /// Sequential layout keeps the seven ints in declared order so the struct matches the Win32
        /// SCROLLINFO layout; cbSize must hold the struct size (7 × 4 = 28 bytes) before it is
        /// passed to GetScrollInfo or SetScrollInfo.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SCROLLINFOt
        {
            public int cbSize;
            public int fMask;
            public int nMin;
            public int nMax;
            public int nPage;
            public int nPos;
            public int nTrackPos;
        }
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi, bool redraw);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollPos(IntPtr hwnd, int nBar, int nPos, bool redraw);
        /// <summary>
        /// The A-suffixed entry point is the ANSI PostMessage; it queues the message and returns at
        /// once, while SendMessage below waits until the target window has handled it.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int PostMessageA(IntPtr hWnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);
        /// <summary>
        /// Returns the style bits as uint so WS_VSCROLL and WS_HSCROLL can be tested with a bitwise
        /// AND without sign issues.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern uint GetWindowLong(IntPtr hWnd, int nIndex);

        /// <summary>
        /// Standard scroll notifications; the wParam low word carries one of the SB_ codes below.
        /// </summary>
        private const Int32 WM_HSCROLL = 0x0114;
        private const Int32 WM_VSCROLL = 0x0115;
        private const Int32 LVM_FIRST = 0x1000;
        /// <summary>
        /// Computed as 0x1000 + 20 = 0x1014.
        /// </summary>
        private const Int32 LVM_SCROLL = (LVM_FIRST + 20);

        /// <summary>
        /// Request codes for the low word of a WM_HSCROLL or WM_VSCROLL wParam; the same values
        /// also serve the vertical bar (line up/down, page up/down, top/bottom).
        /// </summary>
        private const int SB_LINELEFT = 0;
        private const int SB_LINERIGHT = 1;
        private const int SB_PAGELEFT = 2;
        private const int SB_PAGERIGHT = 3;
        private const int SB_THUMBPOSITION = 4;
        private const int SB_THUMBTRACK = 5;
        private const int SB_LEFT = 6;
        private const int SB_RIGHT = 7;
        private const int SB_ENDSCROLL = 8;
        /// <summary>
        /// Flag bits for SCROLLINFO.fMask that select which fields are read or written.
        /// </summary>
        private const int SIF_TRACKPOS = 16;
        private const int SIF_RANGE = 1;
        private const int SIF_POS = 4;
        private const int SIF_PAGE = 2;
        /// <summary>
        /// 23 is the sum of SIF_RANGE 1, SIF_PAGE 2, SIF_POS 4 and SIF_TRACKPOS 16, so every field
        /// is covered in one call.
        /// </summary>
        private const int SIF_ALL = 23;
        /// <summary>
        /// Window style bits that show whether a window has its own vertical or horizontal
        /// scrollbar.
        /// </summary>
        public const int WS_VSCROLL = 0x00200000;
        public const int WS_HSCROLL = 0x00100000;

        /// <summary>
        /// The Category attribute files this event under Action in the designer's property grid.
        /// </summary>
        [Category("Action")]
        public event ScrollEventHandler Scrolled;

        /// <summary>
        /// The base call runs first so Resize subscribers see the new size before sizeTree
        /// recalculates against it.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            sizeTree();
        }

        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void treeView1_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void UserControl1_BackgroundImageChanged(object sender, EventArgs e)
        {
            sizeTree();
        }

        /// <summary>
        /// Routes the menu to the inner list view, which covers the whole visible list, so
        /// right-clicks on items show it; the container's own base menu is left unset.
        /// </summary>
        public override System.Windows.Forms.ContextMenuStrip ContextMenuStrip
        {
            get { return myListView.ContextMenuStrip; }
            set { myListView.ContextMenuStrip = value; }
        }

        /// <summary>
        /// Hides the inherited Control.Handle and returns the inner list view's window, so native
        /// calls made through this property target the list, not the container.
        /// </summary>
        public IntPtr Handle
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

        public System.Windows.Forms.ListView.ColumnHeaderCollection Columns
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
        public System.Windows.Forms.ListView.ListViewItemCollection Items
        {
            get { return myListView.Items; }
        }
        /// <summary>
        /// Read-only here; changing the view mode means going through myListView.
        /// </summary>
        public System.Windows.Forms.View View
        {
            get { return myListView.View;}
        }
        public System.Windows.Forms.ListView.SelectedIndexCollection SelectedIndices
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
        public System.Windows.Forms.ListViewAlignment Alignment
        {
            get { return myListView.Alignment; }
            set { myListView.Alignment = value; }
        }

        public event DrawListViewItemEventHandler DrawItem;
        public event EventHandler ItemActivate;
        public event ItemDragEventHandler ItemDrag;
        public event DrawListViewColumnHeaderEventHandler DrawColumnHeader;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event LabelEditEventHandler AfterLabelEdit;
        public event EventHandler DragLeave;
        public event DragEventHandler DragDrop;

        /// <summary>
        /// InitializeComponent runs first because the next lines dereference myListView, which has
        /// no field initializer.
        /// </summary>
        public BelriniaDragListView()
        {
            InitializeComponent();
            
            // Set after InitializeComponent, so these values override whatever the designer
            // assigned; FullRowSelect lets a click anywhere on a row select it in Details view.
            myListView.FullRowSelect = true;
            myListView.LabelEdit = true;
        }

        /// <summary>
        /// Relays the inner list's header click to the overridable OnColumnClick hook, with the
        /// same event args.
        /// </summary>
        private void myListView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            OnColumnClick(e);
        }

        /// <summary>
        /// After a mouse release, sizeTree runs again and the whole container is marked for
        /// repaint.
        /// </summary>
        private void myListView_MouseUp(object sender, MouseEventArgs e)
        {
            sizeTree();
            this.Invalidate();
        }
    }
}

namespace CustomControls
{
    /// <summary>
    /// ListView subclass with double buffering and settings for item reordering by drag.
    /// </summary>
    public class DragAndDropListView : System.Windows.Forms.ListView
    {
        /// <summary>
        /// Holds an item reference for drag handling.
        /// </summary>
        private ListViewItem selectedItem;

        /// <summary>
        /// Defaults to true in the constructor, so reordering is on unless switched off.
        /// </summary>
        private bool allowReorder;
        /// <summary>
        /// Defaults to red in the constructor.
        /// </summary>
        private Color lineColor;

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);

        [Category("Behavior")]
        public bool AllowReorder
        {
            get { return allowReorder; }
            set { allowReorder = value; }
        }
        [Category("Appearance")]
        public Color LineColor
        {
            get { return lineColor; }
            set { lineColor = value; }
        }

        /// <summary>
        /// Computed as 0x1000 + 53 = 0x1035.
        /// </summary>
        private int LVM_SCROLL = 0x1000 + 53;

        public DragAndDropListView()
        {
            // Double buffering paints into an off-screen buffer first, which reduces flicker while
            // items move.
            this.DoubleBuffered = true;

            allowReorder = true;
            // Installing a comparer means the standard ListView uses it whenever the list is
            // sorted.
            ListViewItemSorter = new ListViewItemComparer();
            lineColor = Color.Red;
        }

        /// <summary>
        /// Pairs the list view a drag starts from with the items being dragged, so both travel as
        /// one payload.
        /// </summary>
        private class DragDropDataObject
        {
            private DragAndDropListView listView;
            private ArrayList dragItems;

            public DragAndDropListView ListView
            {
                get { return listView; }
            }

            public ArrayList DragItems
            {
                get { return dragItems; }
            }

            /// <summary>
            /// The item list starts empty rather than null, so callers can add to DragItems
            /// straight away.
            /// </summary>
            public DragDropDataObject(DragAndDropListView listView)
            {
                this.listView = listView;
                dragItems = new ArrayList();
            }
        }
    }
}

namespace CustomControls
{
    public partial class BelriniaComboBoxFrm : Form
    {
        private System.ComponentModel.IContainer components;
        private BelriniaListBox belriniaListBox1;

        /// <summary>
        /// Builds the form's controls, including belriniaListBox1, through the designer method.
        /// </summary>
        public BelriniaComboBoxFrm()
        {
            InitializeComponent();
        }

        private void button1_Click(object sender, EventArgs e)
        {

        }
    }

    public partial class BelriniaListBox : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private CustomScrollbar customScrollbar1;
        private HScrollbar hScrollbar1;
        private System.Windows.Forms.Panel PanScroll;
        private System.Windows.Forms.ListBox listBox1;

        /// <summary>
        /// Calls base first so the Resize event fires with the new bounds, then runs sizeTree.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            sizeTree();
        }

        public BelriniaListBox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Empty handlers with generic EventArgs; calling them has no effect.
        /// </summary>
        private void treeView1_AfterSelect(object sender, EventArgs e)
        {

        }

        private void treeView1_AfterCollapse(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Same SCROLLINFO layout as in the list-view wrapper; cbSize must again be 28 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SCROLLINFOt
        {
            public int cbSize;
            public int fMask;
            public int nMin;
            public int nMax;
            public int nPage;
            public int nPos;
            public int nTrackPos;
        }
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi, bool redraw);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollPos(IntPtr hwnd, int nBar, int nPos, bool redraw);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int PostMessageA(IntPtr hWnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll")]
        public static extern uint GetWindowLong(IntPtr hWnd, int nIndex);

        private const Int32 WM_HSCROLL = 0x0114;
        private const Int32 WM_VSCROLL = 0x0115;
        private const Int32 LVM_FIRST = 0x1000;
        private const Int32 LVM_SCROLL = (LVM_FIRST + 20);

        private const int SB_LINELEFT = 0;
        private const int SB_LINERIGHT = 1;
        private const int SB_PAGELEFT = 2;
        private const int SB_PAGERIGHT = 3;
        private const int SB_THUMBPOSITION = 4;
        private const int SB_THUMBTRACK = 5;
        private const int SB_LEFT = 6;
        private const int SB_RIGHT = 7;
        private const int SB_ENDSCROLL = 8;
        private const int SIF_TRACKPOS = 16;
        private const int SIF_RANGE = 1;
        private const int SIF_POS = 4;
        private const int SIF_PAGE = 2;
        /// <summary>
        /// Again 1 + 2 + 4 + 16, selecting every SCROLLINFO field.
        /// </summary>
        private const int SIF_ALL = 23;
        public const int WS_VSCROLL = 0x00200000;
        public const int WS_HSCROLL = 0x00100000;

        [Category("Action")]
        public event ScrollEventHandler Scrolled;
    }
}

namespace CustomControls
{
    public partial class Form1 : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;

        public Form1()
        {
            InitializeComponent();
        }

        private void button3_Click(object sender, EventArgs e)
        {

        }
    }
}

namespace CustomControls
{
    /// <summary>
    /// TreeView whose only change is double buffering, which reduces flicker when nodes redraw.
    /// </summary>
    public class DoubleBufferTreeView : TreeView
    {
        public DoubleBufferTreeView()
        {
            DoubleBuffered = true;
        }
    }
}

namespace CustomControls
{
    /// <summary>
    /// Plain ListView with double buffering on; it serves as the inner list of BelriniaPicListView.
    /// </summary>
    public class DoubleListView : System.Windows.Forms.ListView
    {
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);

        /// <summary>
        /// Computed as 0x1000 + 53 = 0x1035, kept as an instance field.
        /// </summary>
        private int LVM_SCROLL = 0x1000 + 53;
        public DoubleListView()
        {
            this.DoubleBuffered = true;
        }
    }
}

namespace CustomControls
{
    public partial class BelriniaPicListView : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel PanScroll;
        private CustomScrollbar customScrollbar1;
        private HScrollbar hScrollbar1;
        /// <summary>
        /// Public inner list; like myListView in the drag wrapper, the forwarding properties below
        /// depend on it being set.
        /// </summary>
        public DoubleListView myListView;
        /// <summary>
        /// Public picture boxes that outside code can reach directly.
        /// </summary>
        public System.Windows.Forms.PictureBox Pic_LeftBack;
        public System.Windows.Forms.PictureBox Pic_TopBack;

        protected virtual void OnColumnClick(ColumnClickEventArgs e)
        {
        }
        protected virtual void OnRetrieveVirtualItem(RetrieveVirtualItemEventArgs e)
        {
        }
        protected virtual void OnCacheVirtualItems(CacheVirtualItemsEventArgs e)
        {
        }
        /// <summary>
        /// Coordinates are the inner list's client coordinates, as in the drag wrapper.
        /// </summary>
        public System.Windows.Forms.ListViewItem GetItemAt(int x, int y)
        {
            return myListView.GetItemAt(x, y);
        }

        /// <summary>
        /// Same 28-byte SCROLLINFO layout; set cbSize before use.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SCROLLINFOt
        {
            public int cbSize;
            public int fMask;
            public int nMin;
            public int nMax;
            public int nPage;
            public int nPos;
            public int nTrackPos;
        }
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollInfo(IntPtr hwnd, int nBar, ref SCROLLINFOt lpsi, bool redraw);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SetScrollPos(IntPtr hwnd, int nBar, int nPos, bool redraw);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int PostMessageA(IntPtr hWnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll")]
        public static extern uint GetWindowLong(IntPtr hWnd, int nIndex);

        private const Int32 WM_HSCROLL = 0x0114;
        private const Int32 WM_VSCROLL = 0x0115;
        private const Int32 LVM_FIRST = 0x1000;
        private const Int32 LVM_SCROLL = (LVM_FIRST + 20);
        private const int SB_LINELEFT = 0;
        private const int SB_LINERIGHT = 1;
        private const int SB_PAGELEFT = 2;
        private const int SB_PAGERIGHT = 3;
        private const int SB_THUMBPOSITION = 4;
        private const int SB_THUMBTRACK = 5;
        private const int SB_LEFT = 6;
        private const int SB_RIGHT = 7;
        private const int SB_ENDSCROLL = 8;
        private const int SIF_TRACKPOS = 16;
        private const int SIF_RANGE = 1;
        private const int SIF_POS = 4;
        private const int SIF_PAGE = 2;
        /// <summary>
        /// 1 + 2 + 4 + 16 = 23, every SCROLLINFO field at once.
        /// </summary>
        private const int SIF_ALL = 23;
        public const int WS_VSCROLL = 0x00200000;
        public const int WS_HSCROLL = 0x00100000;

        [Category("Action")]
        public event ScrollEventHandler Scrolled;

        /// <summary>
        /// Base first, then sizeTree, matching the other wrappers.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            sizeTree();
        }

        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void treeView1_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            sizeTree();
        }

        private void UserControl1_BackgroundImageChanged(object sender, EventArgs e)
        {
            sizeTree();
        }

        /// <summary>
        /// The menu is attached to the inner list so it opens over the items.
        /// </summary>
        public override System.Windows.Forms.ContextMenuStrip ContextMenuStrip
        {
            get { return myListView.ContextMenuStrip; }
            set { myListView.ContextMenuStrip = value; }
        }

        /// <summary>
        /// Hides Control.Handle so native calls made through this property reach the inner list
        /// view.
        /// </summary>
        public IntPtr Handle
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

        public System.Windows.Forms.ListView.ColumnHeaderCollection Columns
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
        public System.Windows.Forms.ListView.ListViewItemCollection Items
        {
            get { return myListView.Items; }
        }
        public System.Windows.Forms.View View
        {
            get { return myListView.View; }
        }
        public System.Windows.Forms.ListView.SelectedIndexCollection SelectedIndices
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
        public System.Windows.Forms.ListViewAlignment Alignment
        {
            get { return myListView.Alignment; }
            set { myListView.Alignment = value; }
        }

        public event DrawListViewItemEventHandler DrawItem;
        public event EventHandler ItemActivate;
        public event ItemDragEventHandler ItemDrag;
        public event DrawListViewColumnHeaderEventHandler DrawColumnHeader;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event LabelEditEventHandler AfterLabelEdit;
        public event EventHandler DragLeave;
        public event DragEventHandler DragDrop;
        /// <summary>
        /// Unlike the drag wrapper, this control also declares DragEnter.
        /// </summary>
        public event DragEventHandler DragEnter;

        /// <summary>
        /// InitializeComponent must run before the lines below, which dereference myListView.
        /// </summary>
        public BelriniaPicListView()
        {
            InitializeComponent();

            myListView.FullRowSelect = true;
            myListView.LabelEdit = true;
            // The FormShowpic field initializer has already run before this constructor body, so
            // the preview object exists when frmShow is subscribed to its HaveToShow event.
            FormShowpic.HaveToShow += new EventHandler(frmShow);
            // Each dimension is the primary screen's working area divided by 2.3 and truncated by
            // the int cast; a 1920 × 1040 working area gives 834 × 452 (1920 / 2.3 ≈ 834.8, 1040 /
            // 2.3 ≈ 452.2).
            FormShowpic.WindowSize = new Size((int)(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2.3), (int)(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2.3));
        }

        private void myListView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            OnColumnClick(e);
        }

        /// <summary>
        /// Passes the inner list's header-draw request to this control's subscribers, keeping the
        /// inner list as sender; the null check skips the call when nobody subscribed. ListView
        /// raises this only while OwnerDraw is true.
        /// </summary>
        private void myListView_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e)
        {
            if (DrawColumnHeader != null) DrawColumnHeader(sender, e);
        }

        /// <summary>
        /// Recomputes through sizeTree, then marks the container for a full repaint.
        /// </summary>
        private void myListView_MouseUp(object sender, MouseEventArgs e)
        {
            sizeTree();
            this.Invalidate();
        }

        /// <summary>
        /// Static, so a single object is shared by every instance of this control.
        /// </summary>
        static object ShowBigPic = new object();
        /// <summary>
        /// Created per control instance when it is constructed, before the constructor body
        /// subscribes to its event.
        /// </summary>
        private element.controls.FormShowpic FormShowpic = new element.controls.FormShowpic();
        /// <summary>
        /// Public face of the IsOpen flag; reads and writes go straight to that field.
        /// </summary>
        public bool IsHoverShow
        {
            get { return IsOpen; }
            set { IsOpen = value; }
        }
        /// <summary>
        /// Starts false, so hover display is off until IsHoverShow is set.
        /// </summary>
        private bool IsOpen = false;
    }
}
