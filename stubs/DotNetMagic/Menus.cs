// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): menu bar, popup
// menus and menu commands, shown through Windows Forms' MenuStrip and ContextMenuStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Crownwood.DotNetMagic.Common;

namespace Crownwood.DotNetMagic.Menus
{
    public delegate void CommandHandler(MenuCommand item);

    /// <summary>Passed to a click handler when a command ran through its shortcut key.</summary>
    public class MenuClickEventArgs : EventArgs
    {
        public enum ClickSource { Accelerator }

        internal MenuClickEventArgs(ClickSource source)
        {
            Source = source;
        }

        public ClickSource Source { get; }
    }

    /// <summary>A menu entry: "-" as Text is a separator; commands with children open a submenu.</summary>
    public class MenuCommand
    {
        internal readonly ImageList MenuImages;
        internal readonly int MenuImageIndex;
        private readonly EventHandler clickHandler;

        public MenuCommand(string text) : this(text, null, -1, Shortcut.None, null) { }

        public MenuCommand(string text, ImageList imageList, int imageIndex, EventHandler clickHandler)
            : this(text, imageList, imageIndex, Shortcut.None, clickHandler) { }

        public MenuCommand(string text, ImageList imageList, int imageIndex, Shortcut shortcut, EventHandler clickHandler)
        {
            Text = text;
            MenuImages = imageList;
            MenuImageIndex = imageIndex;
            Shortcut = shortcut;
            this.clickHandler = clickHandler;
        }

        public string Text { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Checked { get; set; }
        public bool Visible { get; set; } = true;
        public Shortcut Shortcut { get; }
        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        /// <summary>Raised just before this command's submenu opens.</summary>
        public event CommandHandler PopupStart;

        internal void RaisePopupStart() => PopupStart?.Invoke(this);

        internal void RaiseClick(EventArgs e) => clickHandler?.Invoke(this, e);
    }

    /// <summary>An ordered list of menu commands; a command may sit in several lists.</summary>
    public class MenuCommandCollection
    {
        private readonly List<MenuCommand> items = new List<MenuCommand>();

        internal MenuCommandCollection() { }

        internal event EventHandler Changed;

        public int Count => items.Count;

        public MenuCommand this[int index] => items[index];

        /// <summary>The first command with exactly this Text, or Nothing.</summary>
        public MenuCommand this[string text] => items.Find(c => c.Text == text);

        public void Add(MenuCommand command) => Insert(items.Count, command);

        public void AddRange(MenuCommand[] commands)
        {
            items.AddRange(commands);
            Changed?.Invoke(this, EventArgs.Empty);
        }

        public void Insert(int index, MenuCommand command)
        {
            items.Insert(index, command);
            Changed?.Invoke(this, EventArgs.Empty);
        }

        public void Remove(MenuCommand command)
        {
            items.Remove(command);
            Changed?.Invoke(this, EventArgs.Empty);
        }

        public void Clear()
        {
            items.Clear();
            Changed?.Invoke(this, EventArgs.Empty);
        }

        public bool Contains(MenuCommand command) => items.Contains(command);

        public int IndexOf(MenuCommand command) => items.IndexOf(command);

        public List<MenuCommand>.Enumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>Builds Windows Forms menu items for commands, afresh each time a menu opens.</summary>
    internal static class MenuItems
    {
        /// <summary>
        /// Fills items with the visible commands; highlight(command, true/false) follows the mouse in their
        /// submenus; a command clicked runs, or is handed to chosen(command) where given.
        /// </summary>
        internal static void Fill(ToolStripItemCollection items, MenuCommandCollection commands, bool topLevel, Action<MenuCommand, bool> highlight, Action<MenuCommand> chosen = null)
        {
            items.Clear();
            foreach (MenuCommand command in commands)
                if (command.Visible)
                    items.Add(Create(command, topLevel, highlight, chosen));
        }

        /// <summary>
        /// Calls highlight(command, true/false) as the mouse enters and leaves the strip's items. The strip's
        /// own mouse moves are followed: Mono raises no MouseEnter on a disabled item.
        /// </summary>
        internal static void FollowMouse(ToolStrip strip, Action<MenuCommand, bool> highlight)
        {
            ToolStripItem over = null;
            Action<ToolStripItem> move = item =>
            {
                if (item == over)
                    return;
                if (over?.Tag is MenuCommand left)
                    highlight(left, false);
                over = item;
                if (item?.Tag is MenuCommand entered)
                    highlight(entered, true);
            };
            strip.MouseMove += (s, e) => move(strip.GetItemAt(e.Location));
            strip.MouseLeave += (s, e) => move(null);
        }

        private static ToolStripItem Create(MenuCommand command, bool topLevel, Action<MenuCommand, bool> highlight, Action<MenuCommand> chosen)
        {
            if (command.Text == "-")
                return new ToolStripSeparator();
            ToolStripMenuItem item = new ToolStripMenuItem(command.Text) { Enabled = command.Enabled, Checked = command.Checked, Tag = command };
            ImageList images = command.MenuImages;
            if (images != null && command.MenuImageIndex >= 0 && command.MenuImageIndex < images.Images.Count)
                item.Image = images.Images[command.MenuImageIndex];
            if (command.Shortcut != Shortcut.None)
                item.ShortcutKeyDisplayString = TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString((Keys)command.Shortcut);
            if (topLevel || command.MenuCommands.Count > 0)
            {
                FollowMouse(item.DropDown, highlight);
                // A placeholder makes the item open a drop-down; the real items are built on opening,
                // after PopupStart has had its say.
                item.DropDownItems.Add(new ToolStripSeparator());
                item.DropDownOpening += (s, e) =>
                {
                    command.RaisePopupStart();
                    Fill(item.DropDownItems, command.MenuCommands, false, highlight, chosen);
                };
            }
            else
                item.Click += (s, e) =>
                {
                    if (chosen != null)
                        chosen(command);
                    else
                        command.RaiseClick(EventArgs.Empty);
                };
            return item;
        }

        /// <summary>The visible, enabled command with this shortcut, searched through enabled submenus.</summary>
        internal static MenuCommand FindShortcut(MenuCommandCollection commands, Shortcut shortcut)
        {
            foreach (MenuCommand command in commands)
            {
                if (!command.Visible || !command.Enabled)
                    continue;
                if (command.Shortcut == shortcut && command.MenuCommands.Count == 0)
                    return command;
                MenuCommand found = FindShortcut(command.MenuCommands, shortcut);
                if (found != null)
                    return found;
            }
            return null;
        }
    }

    /// <summary>
    /// A menu bar. Its MenuCommands show as the top-level menus and the bar follows changes to that
    /// list. Shortcut keys of the commands work anywhere in the bar's form.
    /// </summary>
    public class MenuControl : Control
    {
        private readonly MenuStrip strip = new MenuStrip { Dock = DockStyle.Fill };
        private readonly ShortcutFilter filter;

        public MenuControl()
        {
            filter = new ShortcutFilter(this);
            MenuCommands.Changed += (s, e) => MenuItems.Fill(strip.Items, MenuCommands, true, Highlight);
            MenuItems.FollowMouse(strip, Highlight);
            Controls.Add(strip);
            Height = strip.PreferredSize.Height;
        }

        public VisualStyle Style { get; set; }
        public bool MultiLine { get; set; }
        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        /// <summary>Called when the mouse highlights a command of the bar or of its menus.</summary>
        public virtual void OnSelected(MenuCommand mc) { }

        /// <summary>Called when the highlight leaves a command.</summary>
        public virtual void OnDeselected(MenuCommand mc) { }

        private void Highlight(MenuCommand command, bool on)
        {
            if (on)
                OnSelected(command);
            else
                OnDeselected(command);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Application.AddMessageFilter(filter);
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            Application.RemoveMessageFilter(filter);
            base.OnHandleDestroyed(e);
        }

        /// <summary>Runs the command whose shortcut is pressed while the focus is in the bar's form.</summary>
        private class ShortcutFilter : IMessageFilter
        {
            private const int WM_KEYDOWN = 0x100, WM_SYSKEYDOWN = 0x104;
            private readonly MenuControl bar;
            private bool dispatching;

            public ShortcutFilter(MenuControl bar)
            {
                this.bar = bar;
            }

            public bool PreFilterMessage(ref Message m)
            {
                if (dispatching || (m.Msg != WM_KEYDOWN && m.Msg != WM_SYSKEYDOWN))
                    return false;
                Control target = Control.FromChildHandle(m.HWnd);
                if (target == null || target.FindForm() != bar.FindForm() || !bar.Visible)
                    return false;
                Keys key = ((Keys)(int)m.WParam & Keys.KeyCode) | Control.ModifierKeys;
                MenuCommand command = MenuItems.FindShortcut(bar.MenuCommands, (Shortcut)key);
                if (command == null)
                    return false;
                // While the handler runs, and until the keys it may have re-sent with SendKeys (queued
                // before the BeginInvoke below) are processed, keys go to the focused control.
                dispatching = true;
                try
                {
                    command.RaiseClick(new MenuClickEventArgs(MenuClickEventArgs.ClickSource.Accelerator));
                }
                finally
                {
                    if (bar.IsHandleCreated)
                        bar.BeginInvoke((Action)(() => dispatching = false));
                    else
                        dispatching = false; // the handler closed the form
                }
                return true;
            }
        }
    }

    /// <summary>A context menu of MenuCommands, shown at a screen point by TrackPopup until it closes.</summary>
    public class PopupMenu
    {
        private ContextMenuStrip strip;

        public PopupMenu() { }

        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        /// <summary>Raised when the highlight leaves an item.</summary>
        public event CommandHandler Deselected;

        /// <summary>Shows the menu; once it has closed, runs the command chosen and returns it (Nothing when dismissed).</summary>
        public MenuCommand TrackPopup(Point screenPos)
        {
            if (strip == null)
            {
                strip = new ContextMenuStrip();
                MenuItems.FollowMouse(strip, Highlight);
            }
            MenuCommand chosen = null;
            MenuItems.Fill(strip.Items, MenuCommands, false, Highlight, command => chosen = command);
            List<Control> watched = new List<Control>();
            foreach (Form form in Application.OpenForms)
                Watch(form, watched);
            strip.Show(screenPos);
            while (strip.Visible)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            foreach (Control control in watched)
            {
                control.MouseDown -= Dismiss;
                control.KeyDown -= Dismiss;
            }
            chosen?.RaiseClick(EventArgs.Empty);
            return chosen;
        }

        /// <summary>
        /// Until the menu closes, a press elsewhere in the program's windows, or Escape, closes it. The press
        /// that opened it may have left its control holding the mouse: the menu takes it.
        /// </summary>
        private void Watch(Control control, List<Control> watched)
        {
            if (control.Capture)
                control.Capture = false;
            control.MouseDown += Dismiss;
            control.KeyDown += Dismiss;
            watched.Add(control);
            foreach (Control child in control.Controls)
                Watch(child, watched);
        }

        private void Dismiss(object sender, EventArgs e)
        {
            if (!(e is KeyEventArgs key) || key.KeyCode == Keys.Escape)
                strip.Close(ToolStripDropDownCloseReason.AppClicked);
        }

        private void Highlight(MenuCommand command, bool on)
        {
            if (!on)
                Deselected?.Invoke(command);
        }
    }
}
