// Stand-in for Ascend.Windows.Forms' GradientCaption: a caption bar that paints its text over a gradient running
// from GradientHighColor to the control's BackColor. AllowAnimation, ImageAlign and RenderMode are kept only.
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace Ascend.Windows.Forms
{
    public enum RenderMode
    {
        Professional,
    }

    public class GradientCaption : Control
    {
        private Color gradientHighColor = SystemColors.GradientActiveCaption;
        private bool antiAlias;

        public GradientCaption()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
        }

        public bool AllowAnimation { get; set; }

        public bool AntiAlias
        {
            get { return antiAlias; }
            set { antiAlias = value; Invalidate(); }
        }

        public Color GradientHighColor
        {
            get { return gradientHighColor; }
            set { gradientHighColor = value; Invalidate(); }
        }

        public ContentAlignment ImageAlign { get; set; }

        public RenderMode RenderMode { get; set; }

        protected override void OnTextChanged(System.EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (Width > 0 && Height > 0)
            {
                using (LinearGradientBrush brush = new LinearGradientBrush(ClientRectangle, GradientHighColor, BackColor, LinearGradientMode.Horizontal))
                    e.Graphics.FillRectangle(brush, ClientRectangle);
            }
            e.Graphics.TextRenderingHint = AntiAlias ? TextRenderingHint.AntiAlias : TextRenderingHint.SystemDefault;
            using (Brush text = new SolidBrush(ForeColor))
            using (StringFormat format = new StringFormat { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                e.Graphics.DrawString(Text, Font, text, ClientRectangle, format);
            base.OnPaint(e);
        }
    }
}
