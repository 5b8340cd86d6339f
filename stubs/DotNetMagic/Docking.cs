// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): docking windows
// around a container's inner control, and their saved layout.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Crownwood.DotNetMagic.Common;
using Crownwood.DotNetMagic.Controls;

namespace Crownwood.DotNetMagic.Docking
{
    public delegate void WindowActivatedHandler(DockingManager dm, Window wd);

    public delegate void LoadCustomConfigHandler(XmlTextReader xmlIn);

    public delegate void SaveCustomConfigHandler(XmlTextWriter xmlOut);

    /// <summary>The edge a content is docked at.</summary>
    public enum State { DockLeft, DockRight }

    /// <summary>A control managed by a DockingManager, shown in a docking window under its title.</summary>
    public class Content
    {
        private bool hideButton = true, closeButton = true;

        internal Content(Control control, string title, ImageList imageList, int imageIndex)
        {
            Control = control;
            Title = title;
            Images = imageList;
            ImageIndex = imageIndex;
        }

        internal Control Control { get; }
        internal string Title { get; }
        internal ImageList Images { get; }
        internal int ImageIndex { get; }
        internal WindowContent Window; // where the content is docked; Nothing until first shown

        /// <summary>True while the content is docked and not hidden.</summary>
        public bool Visible { get; internal set; }

        /// <summary>Whether the window caption offers a button that hides the whole window.</summary>
        public bool HideButton
        {
            get { return hideButton; }
            set { hideButton = value; Window?.Invalidate(); }
        }

        /// <summary>Whether the window caption offers a button that hides this content.</summary>
        public bool CloseButton
        {
            get { return closeButton; }
            set { closeButton = value; Window?.Invalidate(); }
        }
    }

    /// <summary>The contents of a DockingManager.</summary>
    public class ContentCollection
    {
        internal readonly List<Content> Items = new List<Content>();

        internal ContentCollection() { }

        public Content Add(Control control, string title) => Add(control, title, null, -1);

        public Content Add(Control control, string title, ImageList imageList, int imageIndex)
        {
            Content content = new Content(control, title, imageList, imageIndex);
            Items.Add(content);
            return content;
        }

        public List<Content>.Enumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>A docking window; FullTitle is its caption.</summary>
    public class Window : Control
    {
        internal Window() { }

        public string FullTitle => Text;
    }

    /// <summary>
    /// A docking window holding one or more contents: a caption with its buttons on top, tabs at the
    /// bottom when more than one content is visible, the active content in between.
    /// </summary>
    public class WindowContent : Window
    {
        private const int CaptionHeight = 20, TabHeight = 22, ButtonSize = 16;
        private readonly DockingManager manager;
        private readonly Panel body = new Panel();
        private Point dragStart;
        private bool dragging;
        internal readonly List<Content> Contents = new List<Content>();
        internal Content Active;
        internal Zone Zone;

        internal WindowContent(DockingManager manager)
        {
            this.manager = manager;
            Controls.Add(body);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        /// <summary>The zone (a docked column or row of windows) this window sits in.</summary>
        public Zone ParentZone => Zone;

        internal bool HasVisible => Contents.Exists(c => c.Visible);

        private List<Content> VisibleContents => Contents.FindAll(c => c.Visible);

        internal void Insert(Content content, int index)
        {
            content.Window = this;
            Contents.Insert(Math.Min(index, Contents.Count), content);
            content.Control.Dock = DockStyle.Fill;
            body.Controls.Add(content.Control);
            content.Visible = true;
        }

        internal void Detach(Content content)
        {
            Contents.Remove(content);
            body.Controls.Remove(content.Control);
            content.Window = null;
            if (Active == content)
                Active = null;
        }

        /// <summary>Shows the active visible content (picking another when it is hidden) and repaints.</summary>
        internal void UpdateState()
        {
            if (Active == null || !Active.Visible)
                Active = Contents.Find(c => c.Visible);
            foreach (Content content in Contents)
                content.Control.Visible = content == Active;
            Text = Active?.Title ?? "";
            Visible = HasVisible;
            PerformLayout();
            Invalidate();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int tabs = VisibleContents.Count > 1 ? TabHeight : 0;
            body.SetBounds(0, CaptionHeight, ClientSize.Width, Math.Max(0, ClientSize.Height - CaptionHeight - tabs));
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            Invalidate();
            manager.RaiseWindowActivated(this);
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            Invalidate();
        }

        // The caption buttons from the right: close (this content), hide (the window), maximise in zone.
        private Rectangle ButtonRect(int slot) =>
            new Rectangle(ClientSize.Width - (slot + 1) * (ButtonSize + 2), (CaptionHeight - ButtonSize) / 2, ButtonSize, ButtonSize);

        private bool ShowsMinMax => manager.ZoneMinMax && Zone != null && Zone.VisibleWindows.Count > 1;

        private Rectangle[] TabRects()
        {
            List<Content> shown = VisibleContents;
            Rectangle[] rects = new Rectangle[shown.Count > 1 ? shown.Count : 0];
            int x = 2;
            for (int i = 0; i < rects.Length; i++)
            {
                int width = Tab.Width(shown[i].Title, Font, shown[i].Images);
                rects[i] = new Rectangle(x, ClientSize.Height - TabHeight, width, TabHeight - 2);
                x += width;
            }
            return rects;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            bool focused = ContainsFocus;
            Rectangle caption = new Rectangle(0, 0, ClientSize.Width, CaptionHeight);
            g.FillRectangle(focused ? SystemBrushes.ActiveCaption : SystemBrushes.InactiveCaption, caption);
            Color textColor = focused ? SystemColors.ActiveCaptionText : SystemColors.InactiveCaptionText;
            TextRenderer.DrawText(g, Text, Font, new Rectangle(4, 0, ClientSize.Width - 60, CaptionHeight), textColor,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
            using (Pen pen = new Pen(textColor))
            {
                if (Active != null && Active.CloseButton)
                {
                    Rectangle r = ButtonRect(0);
                    r.Inflate(-4, -4);
                    g.DrawLine(pen, r.Left, r.Top, r.Right, r.Bottom);
                    g.DrawLine(pen, r.Left, r.Bottom, r.Right, r.Top);
                }
                if (Active != null && Active.HideButton)
                {
                    Rectangle r = ButtonRect(1);
                    g.DrawLine(pen, r.Left + 4, r.Bottom - 5, r.Right - 4, r.Bottom - 5);
                }
                if (ShowsMinMax)
                {
                    Rectangle r = ButtonRect(2);
                    r.Inflate(-4, -4);
                    g.DrawRectangle(pen, r);
                }
            }
            Rectangle[] tabs = TabRects();
            List<Content> shown = VisibleContents;
            for (int i = 0; i < tabs.Length; i++)
            {
                Rectangle r = tabs[i];
                if (shown[i] == Active)
                    g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y - 1, r.Width - 1, r.Height);
                Tab.Draw(g, r, shown[i].Images, shown[i].ImageIndex, shown[i].Title, Font, SystemColors.ControlText);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left)
                return;
            if (e.Y < CaptionHeight)
            {
                if (Active != null && Active.CloseButton && ButtonRect(0).Contains(e.Location))
                    manager.HideContent(Active);
                else if (Active != null && Active.HideButton && ButtonRect(1).Contains(e.Location))
                    manager.HideWindow(this);
                else if (ShowsMinMax && ButtonRect(2).Contains(e.Location))
                    Zone.ToggleMaximised(this);
                else
                {
                    dragStart = e.Location;
                    dragging = manager.AllowRedocking;
                    Active?.Control.Select();
                }
                return;
            }
            int tab = Array.FindIndex(TabRects(), r => r.Contains(e.Location));
            if (tab >= 0)
            {
                Active = VisibleContents[tab];
                UpdateState();
                Active.Control.Select();
            }
        }

        /// <summary>Dropping a dragged caption near another edge of the container docks the window there.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!dragging)
                return;
            dragging = false;
            if (Math.Abs(e.X - dragStart.X) + Math.Abs(e.Y - dragStart.Y) > 8)
                manager.Redock(this, PointToScreen(e.Location));
        }
    }

    /// <summary>A column (left, right) or row (top, bottom) of docking windows at one edge of the container.</summary>
    public class Zone : Control
    {
        private const int CollapsedHeight = 20;
        internal readonly Splitter Splitter;
        internal readonly List<WindowContent> Windows = new List<WindowContent>();
        private WindowContent maximised;

        internal Zone(DockStyle edge)
        {
            Dock = edge;
            Splitter = new Splitter { Dock = edge };
            Extent = Vertical ? 200 : 150;
        }

        /// <summary>The form's font scaling leaves the zone alone: its size is the one the user gave it.</summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified) { }

        protected override void ScaleCore(float dx, float dy) { }

        /// <summary>True for a column of windows (left and right edges).</summary>
        internal bool Vertical => Dock == DockStyle.Left || Dock == DockStyle.Right;

        /// <summary>The size across the edge: the width of a column, the height of a row.</summary>
        internal int Extent
        {
            get { return Vertical ? Width : Height; }
            set
            {
                if (Vertical)
                    Width = value;
                else
                    Height = value;
            }
        }

        internal List<WindowContent> VisibleWindows => Windows.FindAll(w => w.HasVisible);

        internal void Insert(WindowContent window, int index)
        {
            window.Zone = this;
            Windows.Insert(Math.Min(index, Windows.Count), window);
            Controls.Add(window);
        }

        internal void Detach(WindowContent window)
        {
            Windows.Remove(window);
            Controls.Remove(window);
            window.Zone = null;
            if (maximised == window)
                maximised = null;
        }

        internal void ToggleMaximised(WindowContent window)
        {
            maximised = maximised == window ? null : window;
            UpdateState();
        }

        internal void UpdateState()
        {
            foreach (WindowContent window in Windows)
                window.UpdateState();
            Visible = Splitter.Visible = VisibleWindows.Count > 0;
            PerformLayout();
        }

        /// <summary>Splits the zone evenly between its visible windows; a maximised one leaves the others their caption.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            List<WindowContent> shown = VisibleWindows;
            if (shown.Count == 0)
                return;
            int length = Vertical ? ClientSize.Height : ClientSize.Width;
            bool max = maximised != null && shown.Contains(maximised) && shown.Count > 1;
            int position = 0;
            for (int i = 0; i < shown.Count; i++)
            {
                int size = max ? (shown[i] == maximised ? length - CollapsedHeight * (shown.Count - 1) : CollapsedHeight)
                    : i == shown.Count - 1 ? length - position : length / shown.Count;
                if (Vertical)
                    shown[i].SetBounds(0, position, ClientSize.Width, size);
                else
                    shown[i].SetBounds(position, 0, size, ClientSize.Height);
                position += size;
            }
        }
    }

    /// <summary>
    /// Docks contents in windows at the edges of a container, inside OuterControl and around
    /// InnerControl; shows and hides them, and saves and restores their layout.
    /// </summary>
    public class DockingManager
    {
        private readonly ContainerControl container;
        private readonly List<Zone> zones = new List<Zone>();

        public DockingManager(ContainerControl container, VisualStyle style)
        {
            this.container = container;
        }

        public ContentCollection Contents { get; } = new ContentCollection();
        public Control InnerControl { get; set; }
        public Control OuterControl { get; set; }

        /// <summary>Whether the user may drag windows to another edge.</summary>
        public bool AllowRedocking { get; set; } = true;

        /// <summary>Whether windows sharing a zone offer a button to maximise one of them.</summary>
        public bool ZoneMinMax
        {
            get { return zoneMinMax; }
            set { zoneMinMax = value; zones.ForEach(z => z.UpdateState()); }
        }
        private bool zoneMinMax = true;

        public event WindowActivatedHandler WindowActivated;
        public event LoadCustomConfigHandler LoadCustomConfig;
        public event SaveCustomConfigHandler SaveCustomConfig;

        internal void RaiseWindowActivated(Window window) => WindowActivated?.Invoke(this, window);

        /// <summary>Docks the content in a new window at the edge and shows it.</summary>
        public WindowContent AddContentWithState(Content content, State state)
        {
            WindowContent window = null;
            Place(content, () => window = AddToEdge(content, state == State.DockLeft ? DockStyle.Left : DockStyle.Right));
            return window;
        }

        /// <summary>Adds the content to the window, as a further tab.</summary>
        public void AddContentToWindowContent(Content content, WindowContent window) =>
            Place(content, () => window.Insert(content, window.Contents.Count));

        /// <summary>Puts the content in a new window at this position of the zone.</summary>
        public void AddContentToZone(Content content, Zone zone, int index) =>
            Place(content, () => AddWindow(content, zone, index));

        public void ShowContent(Content content)
        {
            if (content.Window == null)
                Place(content, () => AddToEdge(content, DockStyle.Right));
            content.Visible = true;
            content.Window.Active = content;
            content.Window.Zone.UpdateState();
        }

        public void HideContent(Content content)
        {
            content.Visible = false;
            content.Window?.Zone.UpdateState();
        }

        internal void HideWindow(WindowContent window)
        {
            foreach (Content content in window.Contents)
                content.Visible = false;
            window.Zone.UpdateState();
        }

        /// <summary>Takes the content out of its window, puts it where place says, and tidies up.</summary>
        private void Place(Content content, Action place)
        {
            content.Window?.Detach(content);
            place();
            Tidy();
        }

        /// <summary>A new window for the content, in the zone at that edge (made when there is none).</summary>
        private WindowContent AddToEdge(Content content, DockStyle edge)
        {
            Zone zone = zones.Find(z => z.Dock == edge) ?? AddZone(edge, 0);
            return AddWindow(content, zone, zone.Windows.Count);
        }

        private WindowContent AddWindow(Content content, Zone zone, int index)
        {
            WindowContent window = new WindowContent(this);
            window.Insert(content, 0);
            zone.Insert(window, index);
            return window;
        }

        /// <summary>A new zone, placed inside OuterControl and outside InnerControl in the docking order.</summary>
        private Zone AddZone(DockStyle edge, int size)
        {
            Zone zone = new Zone(edge);
            if (size > 0)
                zone.Extent = size;
            Control.ControlCollection controls = container.Controls;
            int index = OuterControl != null && controls.Contains(OuterControl) ? controls.GetChildIndex(OuterControl)
                : InnerControl != null && controls.Contains(InnerControl) ? controls.GetChildIndex(InnerControl) + 1
                : controls.Count;
            controls.Add(zone);
            controls.SetChildIndex(zone, Math.Min(index, controls.Count - 1));
            controls.Add(zone.Splitter);
            controls.SetChildIndex(zone.Splitter, controls.GetChildIndex(zone));
            zones.Add(zone);
            return zone;
        }

        /// <summary>Drops windows and zones left without contents and shows the rest as their contents ask.</summary>
        private void Tidy()
        {
            foreach (Zone zone in zones.ToArray())
            {
                foreach (WindowContent window in zone.Windows.ToArray())
                    if (window.Contents.Count == 0)
                    {
                        zone.Detach(window);
                        window.Dispose();
                    }
                if (zone.Windows.Count == 0)
                {
                    container.Controls.Remove(zone.Splitter);
                    container.Controls.Remove(zone);
                    zones.Remove(zone);
                    zone.Dispose();
                }
                else
                    zone.UpdateState();
            }
        }

        /// <summary>Moves a window to the container edge nearest to a screen point.</summary>
        internal void Redock(WindowContent window, Point screenPoint)
        {
            Point p = container.PointToClient(screenPoint);
            Size size = container.ClientSize;
            DockStyle edge = p.X < size.Width / 3 ? DockStyle.Left
                : p.X > size.Width * 2 / 3 ? DockStyle.Right
                : p.Y < size.Height / 2 ? DockStyle.Top : DockStyle.Bottom;
            if (edge == window.Zone.Dock)
                return;
            WindowContent target = null;
            foreach (Content content in window.Contents.ToArray())
            {
                bool visible = content.Visible;
                Place(content, () =>
                {
                    if (target == null)
                        target = AddToEdge(content, edge);
                    else
                        target.Insert(content, target.Contents.Count);
                });
                content.Visible = visible;
            }
            Tidy();
        }

        /// <summary>Writes the layout (zones, windows, contents) and then the caller's own settings.</summary>
        public void SaveConfigToFile(string filename)
        {
            using (XmlTextWriter xml = new XmlTextWriter(filename, Encoding.UTF8))
            {
                xml.Formatting = Formatting.Indented;
                xml.WriteStartDocument();
                xml.WriteStartElement("DockingConfig");
                foreach (Zone zone in zones)
                {
                    xml.WriteStartElement("Zone");
                    xml.WriteAttributeString("Edge", zone.Dock.ToString());
                    xml.WriteAttributeString("Size", zone.Extent.ToString());
                    foreach (WindowContent window in zone.Windows)
                    {
                        xml.WriteStartElement("Window");
                        foreach (Content content in window.Contents)
                        {
                            xml.WriteStartElement("Content");
                            xml.WriteAttributeString("Title", content.Title);
                            xml.WriteAttributeString("Visible", content.Visible.ToString());
                            xml.WriteAttributeString("Active", (content == window.Active).ToString());
                            xml.WriteEndElement();
                        }
                        xml.WriteEndElement();
                    }
                    xml.WriteEndElement();
                }
                xml.WriteStartElement("CustomConfig");
                SaveCustomConfig?.Invoke(xml);
                xml.WriteEndElement();
                xml.WriteEndElement();
                xml.WriteEndDocument();
            }
        }

        /// <summary>
        /// Restores a layout written by SaveConfigToFile, then raises LoadCustomConfig with the reader
        /// on the first of the caller's own elements. Contents the file does not name stay as they are.
        /// The stream is closed afterwards.
        /// </summary>
        public void LoadConfigFromStream(Stream stream)
        {
            using (stream)
            using (XmlTextReader xml = new XmlTextReader(stream))
            {
                Zone zone = null;
                WindowContent window = null;
                string edge = null, size = null;
                while (xml.Read())
                {
                    if (xml.NodeType != XmlNodeType.Element)
                        continue;
                    if (xml.Name == "Zone")
                    {
                        // Zones and windows are made when their first known content turns up.
                        edge = xml.GetAttribute("Edge");
                        size = xml.GetAttribute("Size");
                        zone = null;
                        window = null;
                    }
                    else if (xml.Name == "Window")
                        window = null;
                    else if (xml.Name == "Content" && edge != null)
                    {
                        Content content = Contents.Items.Find(c => c.Title == xml.GetAttribute("Title"));
                        if (content == null)
                            continue;
                        Place(content, () =>
                        {
                            if (zone == null)
                                zone = AddZone((DockStyle)Enum.Parse(typeof(DockStyle), edge), int.Parse(size));
                            if (window == null)
                                window = AddWindow(content, zone, zone.Windows.Count);
                            else
                                window.Insert(content, window.Contents.Count);
                        });
                        content.Visible = bool.Parse(xml.GetAttribute("Visible"));
                        if (bool.Parse(xml.GetAttribute("Active")))
                            window.Active = content;
                    }
                    else if (xml.Name == "CustomConfig")
                    {
                        if (!xml.IsEmptyElement && xml.Read() && xml.MoveToContent() == XmlNodeType.Element)
                            LoadCustomConfig?.Invoke(xml);
                        break;
                    }
                }
                Tidy();
            }
        }
    }
}
