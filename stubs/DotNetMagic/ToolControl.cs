// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): the toolbar.
using System.Drawing;
using System.Windows.Forms;
using Crownwood.DotNetMagic.Common;
using Crownwood.DotNetMagic.Controls.Command;

namespace Crownwood.DotNetMagic.Controls
{
    /// <summary>Where a toolbar command was laid out, in ToolControl client coordinates.</summary>
    public class CommandState
    {
        internal CommandState(CommandBase command, Rectangle drawRect)
        {
            Command = command;
            DrawRect = drawRect;
        }

        internal CommandBase Command { get; }
        public Rectangle DrawRect { get; }
    }

    /// <summary>
    /// A horizontal toolbar. Each paint measures the commands again (CalculateDrawSize) and draws them
    /// (Draw); the mouse hot-tracks and presses ButtonCommands.
    /// </summary>
    public class ToolControl : Control
    {
        private const int SeparatorWidth = 8;
        private CommandState[] layout = new CommandState[0];
        private ButtonCommand hot, down;
        private readonly Details details;

        public ToolControl()
        {
            details = new Details(this);
            Commands = new CommandBaseCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            // A click on a command leaves the focus where it was, in the editor the command acts on.
            SetStyle(ControlStyles.Selectable, false);
        }

        public CommandBaseCollection Commands { get; }

        /// <summary>The laid-out command under a client point, or Nothing.</summary>
        public CommandState CommandStateFromPoint(Point clientPoint)
        {
            foreach (CommandState state in layout)
                if (state.DrawRect.Contains(clientPoint))
                    return state;
            return null;
        }

        protected override Size DefaultSize => new Size(200, 26);

        /// <summary>The fonts and colours handed to the commands.</summary>
        private class Details : ICommandDetails
        {
            private readonly Control bar;

            public Details(Control bar)
            {
                this.bar = bar;
            }

            public VisualStyle Style => VisualStyle.IDE;
            public Direction Direction => Direction.Horizontal;
            public TextEdge TextEdge => TextEdge.Right;
            public Font Font => bar.Font;
            public Color TextColor => bar.ForeColor;
            public Color BaseColor => bar.BackColor;
            public Color TrackBaseColor => SystemColors.ControlDark;
            public Color TrackLightColor => SystemColors.ControlLight;
            public Color TrackLightLightColor => SystemColors.ControlLightLight;
            public Color TrackDarkColor => SystemColors.Highlight;
        }

        private void Arrange(Graphics g)
        {
            layout = new CommandState[Commands.Count];
            int x = 2;
            for (int i = 0; i < layout.Length; i++)
            {
                CommandBase command = Commands[i];
                int width = command is ButtonCommand button ? button.CalculateDrawSize(g, details, true).Width : SeparatorWidth;
                layout[i] = new CommandState(command, new Rectangle(x, 1, width, ClientSize.Height - 2));
                x += width + 1;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Arrange(e.Graphics);
            foreach (CommandState state in layout)
            {
                Rectangle r = state.DrawRect;
                if (state.Command is ButtonCommand button)
                {
                    CommandStates.State look = !button.Enabled || button != hot ? CommandStates.State.Normal
                        : button == down ? CommandStates.State.Pressed : CommandStates.State.HotTrack;
                    button.Draw(e.Graphics, details, r, look, true);
                }
                else
                {
                    int x = r.X + r.Width / 2;
                    e.Graphics.DrawLine(SystemPens.ControlDark, x, r.Y + 2, x, r.Bottom - 3);
                    e.Graphics.DrawLine(SystemPens.ControlLightLight, x + 1, r.Y + 2, x + 1, r.Bottom - 3);
                }
            }
        }

        private void SetHot(ButtonCommand button)
        {
            if (button == hot)
                return;
            hot?.OnHotTrackEnd();
            hot = button;
            hot?.OnHotTrackBegin();
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SetHot(CommandStateFromPoint(e.Location)?.Command as ButtonCommand);
        }

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            SetHot(null);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left && hot != null && hot.Enabled)
            {
                down = hot;
                Invalidate();
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            ButtonCommand pressed = down;
            down = null;
            Invalidate();
            if (pressed != null && pressed == hot && pressed.Enabled)
                pressed.Pressed();
        }
    }
}
