// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): tabbed documents.
// One group of tabs (one leaf) is all the callers use.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Crownwood.DotNetMagic.Controls
{
    public delegate void PageChangeHandler(TabbedGroups tg, TabPage tp);

    public delegate void PageCloseRequestHandler(TabbedGroups tg, TGCloseRequestEventArgs e);

    public enum CompactFlags { All }

    public enum DisplayTabModes { ShowAll }

    /// <summary>Measures and draws a tab: an optional 16-pixel icon and a caption.</summary>
    internal static class Tab
    {
        internal static int Width(string text, Font font, ImageList images) =>
            TextRenderer.MeasureText(text, font).Width + 12 + (images != null ? 18 : 0);

        internal static void Draw(Graphics g, Rectangle r, ImageList images, int imageIndex, string text, Font font, Color color)
        {
            int x = r.X + 6;
            if (images != null)
            {
                if (imageIndex >= 0 && imageIndex < images.Images.Count)
                    g.DrawImage(images.Images[imageIndex], x, r.Y + (r.Height - 16) / 2, 16, 16);
                x += 18;
            }
            TextRenderer.DrawText(g, text, font, new Rectangle(x, r.Y, r.Right - x, r.Height), color,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.SingleLine);
        }
    }

    /// <summary>A document tab: a caption, an icon index into TabbedGroups.ImageList, and the control shown.</summary>
    public class TabPage
    {
        private string text;
        internal Control Owner; // the tab strip showing this page, repainted when the text changes

        public TabPage(string title, Control control, int imageIndex)
        {
            text = title;
            Control = control;
            ImageIndex = imageIndex;
        }

        internal int ImageIndex { get; }
        public Control Control { get; }

        /// <summary>The current caption, the same as Text.</summary>
        public string Title => text;

        public string Text
        {
            get { return text; }
            set { text = value; Owner?.Invalidate(); }
        }
    }

    /// <summary>The page the user asked to close; a handler sets Cancel to keep it.</summary>
    public class TGCloseRequestEventArgs : EventArgs
    {
        internal TGCloseRequestEventArgs(TabPage page)
        {
            TabPage = page;
        }

        public TabPage TabPage { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>The pages of a leaf, in tab order.</summary>
    public class TabPageCollection
    {
        private readonly LeafTabControl tabs;

        internal TabPageCollection(LeafTabControl tabs)
        {
            this.tabs = tabs;
        }

        public int Count => tabs.Pages.Count;

        public TabPage this[int index] => tabs.Pages[index];

        public void Add(TabPage page) => tabs.AddPage(page);

        public void Remove(TabPage page) => tabs.RemovePage(page);

        public List<TabPage>.Enumerator GetEnumerator() => tabs.Pages.GetEnumerator();
    }

    /// <summary>A group of tabs inside TabbedGroups.</summary>
    public class TabGroupLeaf
    {
        internal TabGroupLeaf(TabbedGroups group)
        {
            TabControl = new LeafTabControl(group);
            TabPages = new TabPageCollection(TabControl);
        }

        public TabPageCollection TabPages { get; }
        public LeafTabControl TabControl { get; }
    }

    /// <summary>
    /// The tab strip of a leaf and the area below it, where the selected page's control is shown.
    /// A button at the strip's right end asks to close the selected page.
    /// </summary>
    public class LeafTabControl : Control
    {
        private const int HeaderHeight = 24, CloseSize = 16;
        private readonly TabbedGroups group;
        private TabPage selected;
        internal readonly List<TabPage> Pages = new List<TabPage>();

        internal LeafTabControl(TabbedGroups group)
        {
            this.group = group;
            Dock = DockStyle.Fill;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        /// <summary>The page shown, or Nothing when there are no pages. Every change raises PageChanged.</summary>
        public TabPage SelectedTab
        {
            get { return selected; }
            set
            {
                if (value != selected && (value == null || Pages.Contains(value)))
                    Show(value);
            }
        }

        private void Show(TabPage page)
        {
            if (selected != null)
                selected.Control.Visible = false;
            selected = page;
            if (selected != null)
                selected.Control.Visible = true;
            PerformLayout();
            Invalidate();
            group.RaisePageChanged(selected);
        }

        internal void AddPage(TabPage page)
        {
            Pages.Add(page);
            page.Owner = this;
            page.Control.Visible = false;
            Controls.Add(page.Control);
            if (selected == null)
                SelectedTab = page;
            Invalidate();
        }

        internal void RemovePage(TabPage page)
        {
            int index = Pages.IndexOf(page);
            if (index < 0)
                return;
            Pages.RemoveAt(index);
            page.Owner = null;
            Controls.Remove(page.Control);
            if (page == selected)
                Show(Pages.Count == 0 ? null : Pages[Math.Min(index, Pages.Count - 1)]);
            Invalidate();
        }

        private Rectangle CloseRect => new Rectangle(ClientSize.Width - CloseSize - 4, (HeaderHeight - CloseSize) / 2, CloseSize, CloseSize);

        private Rectangle[] TabRects()
        {
            Rectangle[] rects = new Rectangle[Pages.Count];
            int x = 2;
            for (int i = 0; i < rects.Length; i++)
            {
                int width = Tab.Width(Pages[i].Text, Font, group.ImageList);
                rects[i] = new Rectangle(x, 2, width, HeaderHeight - 2);
                x += width;
            }
            return rects;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            selected?.Control.SetBounds(0, HeaderHeight, ClientSize.Width, Math.Max(0, ClientSize.Height - HeaderHeight));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.FillRectangle(SystemBrushes.ControlDark, 0, 0, ClientSize.Width, HeaderHeight);
            Rectangle[] rects = TabRects();
            for (int i = 0; i < rects.Length; i++)
            {
                TabPage page = Pages[i];
                Rectangle r = rects[i];
                if (page == selected)
                {
                    g.FillRectangle(SystemBrushes.Control, r);
                    g.DrawRectangle(SystemPens.ControlDarkDark, r.X, r.Y, r.Width - 1, r.Height);
                }
                Tab.Draw(g, r, group.ImageList, page.ImageIndex, page.Text, Font,
                    page == selected ? SystemColors.ControlText : SystemColors.ControlLightLight);
            }
            if (selected != null)
            {
                Rectangle c = CloseRect;
                c.Inflate(-4, -4);
                g.DrawLine(SystemPens.ControlLightLight, c.Left, c.Top, c.Right, c.Bottom);
                g.DrawLine(SystemPens.ControlLightLight, c.Left, c.Bottom, c.Right, c.Top);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left)
                return;
            if (selected != null && CloseRect.Contains(e.Location))
            {
                group.RequestClose(selected);
                return;
            }
            int tab = Array.FindIndex(TabRects(), r => r.Contains(e.Location));
            if (tab >= 0)
            {
                SelectedTab = Pages[tab];
                Pages[tab].Control.Select();
            }
        }
    }

    /// <summary>
    /// Tabbed documents: one leaf of tabs, created with the control. Raises PageChanged whenever the
    /// selected page changes and PageCloseRequest when the user asks to close a page, which is then
    /// removed unless a handler cancelled.
    /// </summary>
    public class TabbedGroups : Control
    {
        private readonly TabGroupLeaf leaf;

        public TabbedGroups()
        {
            leaf = new TabGroupLeaf(this);
            Controls.Add(leaf.TabControl);
        }

        public bool AtLeastOneLeaf { get; set; } = true;
        public bool AutoCompact { get; set; }
        public Shortcut CloseShortcut { get; set; } = Shortcut.CtrlF4;
        public CompactFlags CompactOptions { get; set; }
        public int DefaultGroupMinimumHeight { get; set; }
        public int DefaultGroupMinimumWidth { get; set; }
        public DisplayTabModes DisplayTabMode { get; set; }
        public bool PageCloseWhenEmpty { get; set; }
        public TabGroupLeaf ProminentLeaf { get; set; }
        public Color ResizeBarColor { get; set; }

        /// <summary>The icons of the tabs, indexed by each TabPage's image index.</summary>
        public ImageList ImageList
        {
            get { return imageList; }
            set { imageList = value; leaf.TabControl.Invalidate(); }
        }
        private ImageList imageList;

        /// <summary>The leaf that holds the pages; there is only one, so setting it changes nothing.</summary>
        public TabGroupLeaf ActiveLeaf
        {
            get { return leaf; }
            set { }
        }

        public TabGroupLeaf LeafForPage(TabPage page) => leaf.TabControl.Pages.Contains(page) ? leaf : null;

        public event PageChangeHandler PageChanged;

        /// <summary>With a single leaf the prominent leaf never changes, so this is never raised.</summary>
        public event EventHandler ProminentLeafChanged { add { } remove { } }

        public event PageCloseRequestHandler PageCloseRequest;

        internal void RaisePageChanged(TabPage page) => PageChanged?.Invoke(this, page);

        /// <summary>Asks the handlers to close the page, then removes it unless they cancelled.</summary>
        internal void RequestClose(TabPage page)
        {
            TGCloseRequestEventArgs e = new TGCloseRequestEventArgs(page);
            PageCloseRequest?.Invoke(this, e);
            if (!e.Cancel)
                leaf.TabPages.Remove(page);
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            TabPage page = leaf.TabControl.SelectedTab;
            if (CloseShortcut != Shortcut.None && keyData == (Keys)CloseShortcut && page != null)
            {
                RequestClose(page);
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }
    }
}
