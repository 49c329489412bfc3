// Stand-in for Topaz's SigPlusNET control (the driver of a Topaz LCD signature pad), offering only the
// members 010 MedicsSignature calls. The control's own surface is the pad: it shows the pad's 240 x 64
// LCD scaled to the control, a mouse stroke on it is ink, and a click on a hot spot (or the digit key of
// the hot spot's number while the control has the focus) presses that hot spot. The pad is always
// connected. GetSigImage renders the ink at the control's current size.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace Topaz
{
    public class SigPlusNET : Control
    {
        const int LcdWidth = 240, LcdHeight = 64;
        // The LCD as shown (foreground) and its background memory, which LCDRefresh mode 2 brings up.
        readonly Bitmap lcd = new Bitmap(LcdWidth, LcdHeight), background = new Bitmap(LcdWidth, LcdHeight);
        readonly List<List<PointF>> strokes = new List<List<PointF>>(); // ink, in logical tablet units
        readonly Dictionary<int, Rectangle> hotSpots = new Dictionary<int, Rectangle>(); // LCD pixels
        readonly Dictionary<int, int> presses = new Dictionary<int, int>();
        List<PointF> stroke;
        int tabletState, logicalXSize = 2000, logicalYSize = 700, justifyMode, justifyX, justifyY;

        public SigPlusNET()
        {
            SetStyle(ControlStyles.Selectable | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            foreach (var memory in new[] { lcd, background })
                using (var g = Graphics.FromImage(memory)) g.Clear(Color.White);
        }

        // The pad always answers, so the com test changes nothing.
        public void SetTabletComTest(int value) { }
        public void SetTabletState(int value) { tabletState = value; }
        public int GetTabletState() { return tabletState; }

        // The sensor's raw range: the control's surface is the sensor, mapped straight to the logical size.
        public void SetTabletXStart(int value) { }
        public void SetTabletXStop(int value) { }
        public void SetTabletYStart(int value) { }
        public void SetTabletYStop(int value) { }
        public void SetTabletLogicalXSize(int value) { logicalXSize = value; }
        public void SetTabletLogicalYSize(int value) { logicalYSize = value; }

        // Capture mode, LCD window and signature window: ink is captured anywhere off the hot spots.
        public void SetLCDCaptureMode(int mode) { }
        public void LCDSetWindow(int x, int y, int width, int height) { }
        public void SetSigWindow(int coords, int x, int y, int width, int height) { }
        public void ClearSigWindow(int window) { }

        // dest 0 draws on the LCD, dest 1 into the background memory.
        public void LCDSendGraphic(int dest, int type, int x, int y, Bitmap graphic)
        {
            using (var g = Graphics.FromImage(dest == 0 ? lcd : background)) g.DrawImage(graphic, x, y, graphic.Width, graphic.Height);
            if (dest == 0) ShowLcd();
        }

        // mode 0 clears the area, 1 inverts it, 2 brings the background memory up into it.
        public void LCDRefresh(int mode, int x, int y, int width, int height)
        {
            var area = Rectangle.Intersect(new Rectangle(x, y, width, height), new Rectangle(0, 0, LcdWidth, LcdHeight));
            for (int px = area.Left; px < area.Right; px++)
                for (int py = area.Top; py < area.Bottom; py++)
                {
                    Color c = lcd.GetPixel(px, py);
                    if (mode == 0) c = Color.White;
                    else if (mode == 1) c = Color.FromArgb(255 - c.R, 255 - c.G, 255 - c.B);
                    else if (mode == 2) c = background.GetPixel(px, py);
                    lcd.SetPixel(px, py, c);
                }
            ShowLcd();
        }

        // The LCD is shown at once, as the pad's would be, even while the caller keeps the UI thread busy.
        void ShowLcd()
        {
            Refresh();
            if (IsHandleCreated)
                using (var g = CreateGraphics()) g.Flush(FlushIntention.Sync);
        }

        public void ClearTablet()
        {
            strokes.Clear();
            presses.Clear();
            Invalidate();
        }

        public int NumberOfTabletPoints() { return strokes.Sum(s => s.Count); }

        public void KeyPadClearHotSpotList()
        {
            hotSpots.Clear();
            presses.Clear();
        }

        public void KeyPadAddHotSpot(int number, int coords, int x, int y, int width, int height)
        {
            hotSpots[number] = new Rectangle(x, y, width, height);
            Invalidate();
        }

        // The number of presses on the hot spot since the tablet was last cleared.
        public int KeyPadQueryHotSpot(int number)
        {
            int count;
            return presses.TryGetValue(number, out count) ? count : 0;
        }

        public void SetJustifyMode(int value) { justifyMode = value; }
        public void SetJustifyX(int value) { justifyX = value; }
        public void SetJustifyY(int value) { justifyY = value; }

        // The ink on white at the control's size. Justify mode 0 keeps the ink where it was drawn; any other
        // mode zooms it to fill the image less JustifyX/JustifyY logical units at each side, centred.
        public Image GetSigImage()
        {
            var image = new Bitmap(Width, Height);
            float sx = (float)Width / logicalXSize, sy = (float)Height / logicalYSize, ox = 0, oy = 0;
            var points = strokes.SelectMany(s => s).ToList();
            if (justifyMode != 0 && points.Count > 0)
            {
                float left = points.Min(p => p.X), top = points.Min(p => p.Y);
                float inkWidth = Math.Max(points.Max(p => p.X) - left, 1), inkHeight = Math.Max(points.Max(p => p.Y) - top, 1);
                float areaWidth = Width - 2 * justifyX * sx, areaHeight = Height - 2 * justifyY * sy;
                sx = sy = Math.Min(areaWidth / inkWidth, areaHeight / inkHeight);
                ox = (Width - inkWidth * sx) / 2 - left * sx;
                oy = (Height - inkHeight * sy) / 2 - top * sy;
            }
            using (var g = Graphics.FromImage(image))
            {
                g.Clear(Color.White);
                DrawInk(g, sx, sy, ox, oy);
            }
            return image;
        }

        void DrawInk(Graphics g, float sx, float sy, float ox, float oy)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var pen = new Pen(Color.Black, 2))
                foreach (var s in strokes)
                {
                    var line = s.Select(p => new PointF(p.X * sx + ox, p.Y * sy + oy)).ToArray();
                    if (line.Length > 1) g.DrawLines(pen, line);
                    else g.FillRectangle(Brushes.Black, line[0].X - 1, line[0].Y - 1, 2, 2);
                }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            float sx = (float)Width / LcdWidth, sy = (float)Height / LcdHeight;
            e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor;
            e.Graphics.DrawImage(lcd, 0, 0, Width, Height);
            foreach (var spot in hotSpots.Values)
                e.Graphics.DrawRectangle(Pens.Gray, spot.X * sx, spot.Y * sy, spot.Width * sx, spot.Height * sy);
            DrawInk(e.Graphics, (float)Width / logicalXSize, (float)Height / logicalYSize, 0, 0);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            if (tabletState == 0) return;
            var spot = hotSpots.Where(h => h.Value.Contains(e.X * LcdWidth / Width, e.Y * LcdHeight / Height)).Select(h => (int?)h.Key).FirstOrDefault();
            if (spot.HasValue) Press(spot.Value);
            else
            {
                stroke = new List<PointF>();
                strokes.Add(stroke);
                OnMouseMove(e);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (stroke == null) return;
            stroke.Add(new PointF((float)e.X * logicalXSize / Width, (float)e.Y * logicalYSize / Height));
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e) { stroke = null; }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            int number = e.KeyCode >= Keys.D1 && e.KeyCode <= Keys.D9 ? e.KeyCode - Keys.D0 : e.KeyCode - Keys.NumPad0;
            if (tabletState != 0 && hotSpots.ContainsKey(number)) Press(number);
        }

        void Press(int number)
        {
            int count;
            presses.TryGetValue(number, out count);
            presses[number] = count + 1;
        }
    }
}
