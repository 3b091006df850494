/*
 * A RichTextBox that paints its own text over a transparent background, placing the plain Text in
 * the client rectangle according to two alignment properties.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BootSkinVista
{
    public class TransparentRichTextBox : RichTextBox
    {
        #region FIELDS

        private StringAlignment _Alignment;
        private StringAlignment _LineAlignment;

        #endregion FIELDS

        #region CONTRUCTORS
        public TransparentRichTextBox()
            : base()
        {
            // SupportsTransparentBackColor must be on before BackColor is set to Transparent,
            // which the control otherwise rejects; UserPaint hands drawing to OnPaint.
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            SetStyle(ControlStyles.UserPaint, true);

            this.BackColor = Color.Transparent;
        }

        #endregion CONTRUCTORS

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // Draws the plain Text in a single Font and ForeColor with no trimming, so text beyond
            // the client rectangle is clipped.
            using (StringFormat format = new StringFormat())
            {
                format.Alignment = _Alignment;
                format.LineAlignment = _LineAlignment;
                format.Trimming = StringTrimming.None;

                g.MeasureString(this.Text, this.Font, this.ClientSize, format);

                using (SolidBrush forecolor = new SolidBrush(this.ForeColor))
                {
                    g.DrawString(this.Text, this.Font, forecolor, this.ClientRectangle, format);
                }
            }
        }

        #region PROPERTIES

        [Category("Appearance")]
        [Description("The vertical alignment of the control's text.")]
        [DefaultValue(StringAlignment.Near)]
        public StringAlignment Alignment
        {
            // Feeds StringFormat.Alignment, the horizontal placement. The setter doesn't
            // invalidate, so a change shows at the next repaint.
            get { return _Alignment; }
            set { _Alignment = value; }
        }
        [Category("Appearance")]
        [Description("The horizontal alignment of the control's text.")]
        [DefaultValue(StringAlignment.Near)]
        public StringAlignment LineAlignment
        {
            // Feeds StringFormat.LineAlignment, the vertical placement; like Alignment, it takes
            // effect at the next repaint.
            get { return _LineAlignment; }
            set { _LineAlignment = value; }
        }
        #endregion PROPERTIES
    }
}
