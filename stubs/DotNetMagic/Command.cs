// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): toolbar commands
// and the helpers that draw them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Crownwood.DotNetMagic.Common;

namespace Crownwood.DotNetMagic.Controls.Command
{
    /// <summary>
    /// Holds the drawing State enum. A VB standard module, so that callers importing both this
    /// namespace and Docking find Docking.State for a bare "State": VB looks at a namespace's
    /// ordinary types before its modules' members, while the full name
    /// Crownwood.DotNetMagic.Controls.Command.State still finds this one.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class CommandStates
    {
        /// <summary>How a command is drawn: 0 normal, 1 hot (mouse over), 2 pressed.</summary>
        public enum State { Normal = 0, HotTrack = 1, Pressed = 2 }
    }

    /// <summary>Where a button's text sits beside its image.</summary>
    public enum TextEdge { Right }

    /// <summary>Push buttons click; Toggle buttons flip Pushed on each click.</summary>
    public enum ButtonStyle { Push, Toggle }

    /// <summary>Fonts and colours a ToolControl hands to its commands for measuring and drawing.</summary>
    public interface ICommandDetails
    {
        VisualStyle Style { get; }
        Direction Direction { get; }
        TextEdge TextEdge { get; }
        Font Font { get; }
        Color TextColor { get; }
        Color BaseColor { get; }
        Color TrackBaseColor { get; }
        Color TrackLightColor { get; }
        Color TrackLightLightColor { get; }
        Color TrackDarkColor { get; }
    }

    /// <summary>An image shown on a button.</summary>
    public class CommandImage
    {
        internal readonly Image Picture;

        public CommandImage(Image image)
        {
            Picture = image;
        }
    }

    /// <summary>An entry of a ToolControl.</summary>
    public class CommandBase
    {
        private bool enabled = true;
        internal Control Owner; // the ToolControl showing this command, repainted on changes

        internal CommandBase() { }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; Owner?.Invalidate(); }
        }
    }

    /// <summary>A thin vertical line between groups of buttons; not clickable.</summary>
    public class SeparatorCommand : CommandBase
    {
        public SeparatorCommand() { }
    }

    /// <summary>A toolbar button with an image and optional text.</summary>
    public class ButtonCommand : CommandBase
    {
        private readonly EventHandler click;
        private ButtonStyle buttonStyle;

        public ButtonCommand(Image image, string text, ButtonStyle style, EventHandler clickHandler)
        {
            CommandImage = new CommandImage(image);
            Text = text ?? "";
            buttonStyle = style;
            click = clickHandler;
        }

        public string Text { get; }
        public CommandImage CommandImage { get; }
        public bool Pushed { get; private set; }

        public ButtonStyle ButtonStyle
        {
            get { return buttonStyle; }
            set { buttonStyle = value; Owner?.Invalidate(); }
        }

        /// <summary>Size of the button: the image and text plus a 4-pixel margin on each side.</summary>
        public virtual Size CalculateDrawSize(Graphics g, ICommandDetails details, bool topLevel)
        {
            Size size = CommandImage.Picture?.Size ?? new Size(16, 16);
            if (Text.Length > 0)
            {
                Size text = Size.Ceiling(g.MeasureString(Text, details.Font));
                size = new Size(size.Width + 2 + text.Width, Math.Max(size.Height, text.Height));
            }
            return new Size(size.Width + 8, size.Height + 8);
        }

        public virtual void Draw(Graphics g, ICommandDetails details, Rectangle drawRect, CommandStates.State state, bool topLevel)
        {
            CommandDraw.DrawButtonCommandBack(g, details.Style, details.Direction, drawRect, state, details.BaseColor,
                details.TrackBaseColor, details.TrackLightColor, details.TrackLightLightColor, details.TrackDarkColor, ButtonStyle, Pushed);
            CommandDraw.DrawButtonCommandInside(g, details.Style, details.Direction, drawRect, state, Enabled, details.TextEdge,
                details.Font, details.TextColor, details.BaseColor, Text, CommandImage);
            CommandDraw.DrawButtonCommandOutline(g, details.Style, details.Direction, drawRect, state, details.BaseColor,
                details.TrackBaseColor, details.TrackLightColor, details.TrackLightLightColor, details.TrackDarkColor, ButtonStyle, Pushed);
        }

        /// <summary>A click: a Toggle button flips Pushed first, then the handler runs with this command as sender.</summary>
        public virtual void Pressed()
        {
            if (buttonStyle == ButtonStyle.Toggle)
                Pushed = !Pushed;
            Owner?.Invalidate();
            click?.Invoke(this, EventArgs.Empty);
        }

        protected internal virtual void OnHotTrackBegin() { }

        protected internal virtual void OnHotTrackEnd() { }
    }

    /// <summary>Draws the parts of a button: background, image and text, border.</summary>
    public class CommandDraw
    {
        private CommandDraw() { }

        public static void DrawButtonCommandBack(Graphics g, VisualStyle style, Direction direction, Rectangle drawRect,
            CommandStates.State state, Color baseColor, Color trackBase, Color trackLight, Color trackLightLight,
            Color trackBorder, ButtonStyle buttonStyle, bool pushed)
        {
            Color back = state == CommandStates.State.Pressed ? trackBase
                : state == CommandStates.State.HotTrack ? trackLight
                : pushed ? trackLightLight : baseColor;
            using (Brush brush = new SolidBrush(back))
                g.FillRectangle(brush, drawRect);
        }

        public static void DrawButtonCommandInside(Graphics g, VisualStyle style, Direction direction, Rectangle drawRect,
            CommandStates.State state, bool enabled, TextEdge edge, Font font, Color textColor, Color baseColor,
            string text, CommandImage image)
        {
            Image picture = image?.Picture;
            int textWidth = string.IsNullOrEmpty(text) ? 0 : (int)Math.Ceiling(g.MeasureString(text, font).Width) + 2;
            int width = (picture?.Width ?? 0) + textWidth;
            int x = drawRect.X + (drawRect.Width - width) / 2;
            int shift = state == CommandStates.State.Pressed ? 1 : 0;
            if (picture != null)
            {
                int y = drawRect.Y + (drawRect.Height - picture.Height) / 2 + shift;
                if (enabled)
                    g.DrawImage(picture, x + shift, y, picture.Width, picture.Height);
                else
                    ControlPaint.DrawImageDisabled(g, picture, x + shift, y, baseColor);
                x += picture.Width + 2;
            }
            if (textWidth > 0)
            {
                Rectangle textRect = new Rectangle(x + shift, drawRect.Y + shift, drawRect.Right - x, drawRect.Height);
                TextRenderer.DrawText(g, text, font, textRect, enabled ? textColor : SystemColors.GrayText,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.SingleLine);
            }
        }

        public static void DrawButtonCommandOutline(Graphics g, VisualStyle style, Direction direction, Rectangle drawRect,
            CommandStates.State state, Color baseColor, Color trackBase, Color trackLight, Color trackLightLight,
            Color trackBorder, ButtonStyle buttonStyle, bool pushed)
        {
            if (state == CommandStates.State.Normal && !pushed)
                return;
            using (Pen pen = new Pen(trackBorder))
                g.DrawRectangle(pen, drawRect.X, drawRect.Y, drawRect.Width - 1, drawRect.Height - 1);
        }
    }

    /// <summary>The commands of a ToolControl, in display order.</summary>
    public class CommandBaseCollection : IEnumerable
    {
        private readonly List<CommandBase> items = new List<CommandBase>();
        private readonly Control owner;

        internal CommandBaseCollection(Control owner)
        {
            this.owner = owner;
        }

        internal int Count => items.Count;

        public CommandBase this[int index] => items[index];

        public void AddRange(CommandBase[] commands)
        {
            foreach (CommandBase command in commands)
            {
                command.Owner = owner;
                items.Add(command);
            }
            owner.Invalidate();
        }

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }
}
