// Stand-in for DevExpress.XtraSplashScreen (WinForms): the overlay form is a plain borderless window laid over the
// owner control, painted by the custom painter given to ShowOverlayForm.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraSplashScreen
{
    public enum WaitAnimationType { Image, Line, Circle, Pie }

    public interface IOverlaySplashScreenHandle : IDisposable
    {
        void Close();
        bool IsClosed { get; }
    }

    public interface IOverlayWindowPainter
    {
        void Draw(OverlayWindowCustomDrawContext context);
    }

    public partial class OverlayWindowDrawArgs
    {
        public OverlayWindowDrawArgs(GraphicsCache cache, Rectangle bounds) { Cache = cache; Bounds = bounds; }
        public GraphicsCache Cache { get; }
        public Rectangle Bounds { get; }
    }

    /// <summary>What a painter draws with; DrawBackground/DrawImage do the default parts.</summary>
    public partial class OverlayWindowCustomDrawContext
    {
        readonly Color backColor, foreColor;
        readonly Image image;
        public OverlayWindowCustomDrawContext(OverlayWindowDrawArgs drawArgs, Color backColor, Color foreColor, Image image)
        { DrawArgs = drawArgs; this.backColor = backColor; this.foreColor = foreColor; this.image = image; }
        public OverlayWindowDrawArgs DrawArgs { get; }
        public bool Handled { get; set; }
        public void DrawBackground() { using (var b = new SolidBrush(backColor)) DrawArgs.Cache.FillRectangle(b, DrawArgs.Bounds); }
        /// <summary>
        /// The stub draws the image or a fixed 32-pixel circle with no animation, and never reads
        /// FadeIn, FadeOut, AnimationType or DisableInput, while DevExpress animates its wait
        /// indicator.
        /// </summary>
        public void DrawImage()
        {
            var r = DrawArgs.Bounds;
            if (image != null) DrawArgs.Cache.Graphics.DrawImage(image, r.Left + (r.Width - image.Width) / 2, r.Top + (r.Height - image.Height) / 2);
            else using (var p = new Pen(foreColor, 3)) DrawArgs.Cache.Graphics.DrawEllipse(p, r.Left + r.Width / 2 - 16, r.Top + r.Height / 2 - 16, 32, 32);
        }
    }

    public abstract partial class OverlayWindowPainterBase : IOverlayWindowPainter
    {
        protected virtual void Draw(OverlayWindowCustomDrawContext context) { }
        void IOverlayWindowPainter.Draw(OverlayWindowCustomDrawContext context) => Draw(context);
    }

    public partial class OverlayWindowOptions
    {
        public bool? FadeIn { get; set; }
        public bool? FadeOut { get; set; }
        public Color? BackColor { get; set; }
        public Color? ForeColor { get; set; }
        public double? Opacity { get; set; }
        public Image Image { get; set; }
        public IOverlayWindowPainter CustomPainter { get; set; }
        public WaitAnimationType? AnimationType { get; set; }
        public bool? DisableInput { get; set; }
    }

    public partial class SplashScreenManager
    {
        sealed class OverlayWindow : Form, IOverlaySplashScreenHandle
        {
            readonly Control owner;
            readonly OverlayWindowOptions options;
            public OverlayWindow(Control owner, OverlayWindowOptions options)
            {
                this.owner = owner; this.options = options;
                FormBorderStyle = FormBorderStyle.None; ShowInTaskbar = false; StartPosition = FormStartPosition.Manual;
                BackColor = options.BackColor ?? Color.White;
                Opacity = options.Opacity ?? 0.7;
                SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint, true);
                Follow(this, EventArgs.Empty);
                owner.SizeChanged += Follow; owner.Move += Follow;
            }
            void Follow(object sender, EventArgs e) { if (!IsDisposed && owner.IsHandleCreated) Bounds = owner.RectangleToScreen(owner.ClientRectangle); }
            protected override void OnPaint(PaintEventArgs e)
            {
                var ctx = new OverlayWindowCustomDrawContext(new OverlayWindowDrawArgs(new GraphicsCache(e.Graphics), ClientRectangle),
                    BackColor, options.ForeColor ?? Color.Black, options.Image);
                options.CustomPainter?.Draw(ctx);
                if (!ctx.Handled) { ctx.DrawBackground(); ctx.DrawImage(); }
            }
            public bool IsClosed => IsDisposed;
            void IOverlaySplashScreenHandle.Close()
            {
                owner.SizeChanged -= Follow; owner.Move -= Follow;
                if (!IsDisposed) Close();
            }
        }

        public static IOverlaySplashScreenHandle ShowOverlayForm(Control owner, OverlayWindowOptions options)
        {
            if (owner == null) throw new ArgumentNullException(nameof(owner));
            var w = new OverlayWindow(owner, options ?? new OverlayWindowOptions());
            var form = owner.FindForm();
            if (form != null && form != owner) w.Show(form); else w.Show();
            return w;
        }

        /// <summary>
        /// Only the fade flags, colors, opacity, image, painter, animation type and disableInput
        /// reach the options; skinName, rotationParameters, startupDelay, imageSize,
        /// lineAnimationParameters, useDirectX and trackOwnerBounds are dropped here, whereas
        /// DevExpress applies them.
        /// </summary>
        public static IOverlaySplashScreenHandle ShowOverlayForm(Control owner, bool? fadeIn = null, bool? fadeOut = null, Color? backColor = null, Color? foreColor = null,
            int? opacity = null, Image image = null, IOverlayWindowPainter customPainter = null, string skinName = null, object rotationParameters = null,
            int? startupDelay = null, Size? imageSize = null, WaitAnimationType? animationType = null, object lineAnimationParameters = null,
            bool? useDirectX = null, bool? disableInput = null, bool? trackOwnerBounds = null)
            => ShowOverlayForm(owner, new OverlayWindowOptions
            {
                FadeIn = fadeIn, FadeOut = fadeOut, BackColor = backColor, ForeColor = foreColor, Opacity = opacity / 255.0, Image = image,
                CustomPainter = customPainter, AnimationType = animationType, DisableInput = disableInput
            });

        public static void CloseOverlayForm(IOverlaySplashScreenHandle handle) => handle?.Close();
    }
}
