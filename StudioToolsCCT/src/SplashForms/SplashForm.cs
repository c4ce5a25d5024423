using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Globalization;

namespace Studio.Tools.CCT.SplashForms
{
    /// <summary>
    /// Splash screen shown while the application starts.
    /// </summary>
    public partial class SplashForm : Form
    {
        #region Fields

        /// <summary>
        /// Corner radius in pixels, used by both the clipping region and the painted outline so the
        /// border follows the clipped edge.
        /// </summary>
        static int mArc = 5;

        static Font mProtocolFont = new Font("Tahoma", 9.0f);
        static Font mCCTListHeaderFont = new Font("Tahoma", 12, FontStyle.Bold);
        static Font mCopyrightInfoFont = new Font("Tahoma", 7.25f, FontStyle.Bold);
        static Font mCopyrightWarningFont = new Font("Tahoma", 7.0f);

        static Font mTitleFont = new Font("Tahoma", 10, FontStyle.Bold);

        /// <summary>
        /// Labels drawn as bullet rows in OnPaint, in the order they were added.
        /// </summary>
        List<string> mProtocolList = new List<string>();

        /// <summary>
        /// These hold resource key names only until the constructor replaces them with translated
        /// text; being static, the replacement applies to every SplashForm.
        /// </summary>
        static string CopyrightWarning = "CopyrightWarning";
        static string CopyrightInfo = "CopyrightInfo";
        static string ToolLabel = "ToolLabel";
        static string VersionInfo = "VersionInfo";

        private System.ComponentModel.IContainer components;

        #endregion


        #region Constructor

        public SplashForm()
        {
            InitializeComponent();
            // The region uses the full Width and Height, while OnPaint strokes a path one pixel
            // smaller, so the outline lies inside the clipped area.
            using (GraphicsPath gp = GetGraphicsPath(0, 0, Width, Height, mArc))
            {
                this.Region = new Region(gp);
            }

            // The three module labels become the bullet rows in OnPaint, in this order.
            UserCurveTool.Languages.StudioResourceManager rm = UserCurveTool.Languages.LanguageResources.Manager;
            AddItemToModuleList(rm.GetString("CurveLabel"));
            AddItemToModuleList(rm.GetString("UploadLabel"));
            AddItemToModuleList(rm.GetString("SpreadSheetLabel"));

            //title
            this.Text = rm.GetString("MiCOMPx40UserProgrammableCurveTool");

            ToolLabel = rm.GetString("EngineeringToolForMiCOMPx40");

            // Invariant culture keeps this line formatted the same in every UI language; it joins
            // the short release version and the build configuration with one space.
            VersionInfo = String.Format(CultureInfo.InvariantCulture, "{0} {1}", Studio.Classes.ApplicationInfo.AssemblyReleaseVersionShort, Studio.Classes.ApplicationInfo.AssemblyConfiguration);
            
            CopyrightInfo = rm.GetString("Copyright");

            //copyright warning below
            CopyrightWarning = rm.GetString("CopyrightWarning");
        }

        private void  AddItemToModuleList(string protocol)
        {
            mProtocolList.Add(protocol);
        }

        #endregion


        #region Protected Method

        protected override void OnPaint(PaintEventArgs e)
        {
            // Any exception thrown while drawing is discarded, and the finally block still lets
            // the base class raise Paint.
            try
            {

                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

                // Width - 1 and Height - 1 keep the one-pixel stroke on the last visible row and
                // column. The gradient runs vertically from light gray at the top to maroon at the
                // bottom.
                using (GraphicsPath gp = GetGraphicsPath(0, 0, this.Width - 1, this.Height - 1, mArc))
                {
                    using (LinearGradientBrush lgb = new LinearGradientBrush(new Point(0, 0), new Point(0, this.Height - 1), Color.LightGray, Color.Maroon))
                    {
                        using (Pen p = new Pen(lgb, 1.0f))
                        {
                            p.LineJoin = LineJoin.Round;
                            e.Graphics.DrawPath(p, gp);
                        }
                    }
                }

                // Left margin of the title block; the bullet squares and texts are indented 20 and
                // 30 pixels past it.
                int iLeft = 120;

                TextRenderer.DrawText(e.Graphics,
                                    ToolLabel,
                                    mCCTListHeaderFont,
                                    new Rectangle(iLeft, 100, this.Width - 90, 30),
                                    Color.Black,
                                    TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);

                // The counter starts at 1, so the first row sits 20 pixels below iCenter. With
                // three labels, the squares land at y 130, 150, 170 and the texts at y 125, 145,
                // 165. The post-increment in DrawString advances i only after that row's position
                // is computed.
                int i = 1;
                foreach (string protocol in mProtocolList)
                {
                    int iCenter = 110;
                    e.Graphics.DrawRectangle(Pens.Gray, iLeft + 20, iCenter + (i * 20), 5, 5);

                    e.Graphics.DrawString(protocol, mProtocolFont, Brushes.Black, iLeft + 30, iCenter - 5 + (i++ * 20), StringFormat.GenericDefault);
                }

                int iSideOffset = 30;


                // Measuring first gives the wrapped height within a box 60 pixels narrower than
                // the form and at most 40 tall. The warning is then placed with its bottom 40
                // pixels above the form's bottom edge: with Height 309 and a measured height of
                // 26, its top is 243.
                Size size = TextRenderer.MeasureText(e.Graphics,
                                                    CopyrightWarning,
                                                    mCopyrightWarningFont,
                                                    new Size(Width - iSideOffset - iSideOffset, 40),
                                                    TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);

                TextRenderer.DrawText(e.Graphics,
                                    CopyrightWarning,
                                    mCopyrightWarningFont,
                                    new Rectangle(iSideOffset, Height - size.Height - 40, size.Width, size.Height),
                                    Color.DarkRed,                                   
                                    TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);

                iSideOffset = 10;
                TextRenderer.DrawText(e.Graphics,
                                    CopyrightInfo,
                                    mCopyrightInfoFont,
                                    new Rectangle(iSideOffset, Height - 22, Width - iSideOffset - iSideOffset, 40),
                                    Color.Black,                                   
                                    TextFormatFlags.NoPrefix | TextFormatFlags.Right);

                TextRenderer.DrawText(e.Graphics,
                                    VersionInfo,
                                    mProtocolFont,
                                    new Rectangle(iSideOffset, 60, Width - iSideOffset - iSideOffset, 20),
                                    Color.Black,
                                    TextFormatFlags.NoPrefix | TextFormatFlags.Right);
            }
            catch (Exception)
            {
            }
            finally
            {
                base.OnPaint(e);
            }
        }

        /// <summary>
        /// The framework reads this when the window handle is created; on versions outside the
        /// checked range, the base parameters are returned unchanged.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams param = base.CreateParams;
                //Windows XP or later.
                if ((Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor > 0) || Environment.OSVersion.Version.Major > 5)
                    //Drop shadow effect on.
                    param.ClassStyle = param.ClassStyle | 0x00020000;
                return param;
            }
        }

        #endregion


        #region Public Method

        /// <summary>
        /// Gets a rectangular <see cref="GraphicsPath"/> with rounded corners
        /// </summary>
        /// <param name="x">The top-left corner x-coordinate.</param>
        /// <param name="y">The top-left corner y-coordinate.</param>
        /// <param name="width">The width.</param>
        /// <param name="height">The height.</param>
        /// <param name="radius">The radius of the quarter circle that forms the corners of the rectangle.</param>
        /// <returns>The rounded rectangle path.</returns>
        public static GraphicsPath GetGraphicsPath(int x, int y, int width, int height, int radius)
        {
            // Each corner arc sits in a square of side 2 × radius, and the straight edges meet the
            // arcs at radius from each corner. For x 0, y 0, width 528, height 309 and radius 5,
            // arcSize is 10, the right arcs start at x 517, the bottom arcs start at y 298, and
            // the top edge runs from x 5 to 523. The caller owns and disposes the returned path.
            int right = x + width;
            int bottom = y + height;
            int bottomStart = bottom - radius;
            int rightStart = right - radius;
            int xStart = x + radius;
            int yStart = y + radius;
            int arcSize = radius * 2;
            int arcOffsetRight = right - arcSize - 1;
            int arcOffsetBottom = bottom - arcSize - 1;

            GraphicsPath path = new GraphicsPath();
            path.StartFigure();
            // Angles are in degrees, measured clockwise from the positive x axis on screen, so the
            // figure is traced clockwise starting at the top-left corner.
            path.AddArc(x, y, arcSize, arcSize, 180.0f, 90.0f);    //Top left.
            path.AddLine(xStart, y, rightStart, y);                 
            path.AddArc(arcOffsetRight, y, arcSize, arcSize, 270.0f, 90.0f);   //Top right.
            path.AddLine(right, yStart, right, bottomStart);        
            path.AddArc(arcOffsetRight, arcOffsetBottom, arcSize, arcSize, 0.0f, 90.0f);    //Bottom right.
            path.AddLine(rightStart, bottom, xStart, bottom);       
            path.AddArc(x, arcOffsetBottom, arcSize, arcSize, 90.0f, 90.0f);    //Bottom left.
            path.AddLine(x, bottomStart, x, yStart);
            path.CloseFigure();

            return path;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
    }
}
