// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): menu bar, popup
// menus and menu commands, shown through Windows Forms' MenuStrip and ContextMenuStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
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
        /// <summary>Fills items with the visible commands; highlight(command, true/false) follows the mouse.</summary>
        internal static void Fill(ToolStripItemCollection items, MenuCommandCollection commands, bool topLevel, Action<MenuCommand, bool> highlight)
        {
            items.Clear();
            foreach (MenuCommand command in commands)
                if (command.Visible)
                    items.Add(Create(command, topLevel, highlight));
        }

        private static ToolStripItem Create(MenuCommand command, bool topLevel, Action<MenuCommand, bool> highlight)
        {
            if (command.Text == "-")
                return new ToolStripSeparator();
            ToolStripMenuItem item = new ToolStripMenuItem(command.Text) { Enabled = command.Enabled, Checked = command.Checked };
            ImageList images = command.MenuImages;
            if (images != null && command.MenuImageIndex >= 0 && command.MenuImageIndex < images.Images.Count)
                item.Image = images.Images[command.MenuImageIndex];
            if (command.Shortcut != Shortcut.None)
                item.ShortcutKeyDisplayString = TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString((Keys)command.Shortcut);
            item.MouseEnter += (s, e) => highlight(command, true);
            item.MouseLeave += (s, e) => highlight(command, false);
            if (topLevel || command.MenuCommands.Count > 0)
            {
                // A placeholder makes the item open a drop-down; the real items are built on opening,
                // after PopupStart has had its say.
                item.DropDownItems.Add(new ToolStripSeparator());
                item.DropDownOpening += (s, e) =>
                {
                    command.RaisePopupStart();
                    Fill(item.DropDownItems, command.MenuCommands, false, highlight);
                };
            }
            else
                item.Click += (s, e) => command.RaiseClick(EventArgs.Empty);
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

    /// <summary>A context menu of MenuCommands, shown at a screen point by TrackPopup.</summary>
    public class PopupMenu
    {
        private ContextMenuStrip strip;

        public PopupMenu() { }

        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        /// <summary>Raised when the highlight leaves an item.</summary>
        public event CommandHandler Deselected;

        public void TrackPopup(Point screenPos)
        {
            if (strip == null)
                strip = new ContextMenuStrip();
            MenuItems.Fill(strip.Items, MenuCommands, false, (command, on) =>
            {
                if (!on)
                    Deselected?.Invoke(command);
            });
            strip.Show(screenPos);
        }
    }
}
