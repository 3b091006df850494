/*
 * A Windows Forms button that tracks its own hover, press and selection state and paints a picture
 * chosen by that state. The picture is either stretched over the client area or cut into a
 * nine-part grid whose borders come from Padding. The mouse overrides change the state only
 * through the ButtonState setter, which raises StateChanged and invalidates, so each real state
 * change leads to a repaint. OnPaint picks the picture for the current state, can fade it by
 * AlphaBlendingLevel, then draws Text placed by TextAlign. The static chain Draw, TileBitmap and
 * GDIPlusBlt does the grid drawing, and each grid piece ends as a DrawImage call from a source
 * rectangle into a target rectangle.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

namespace BootSkinVista
{
    public class StateButton : Button
    {
        /// <summary>
        /// Raised from the ButtonState setter only when the value really changes, carrying the
        /// previous and the new state.
        /// </summary>
        public event EventHandler<StateChangedEventArgs> StateChanged;
  
        /// <summary>
        /// Opacity of the state picture, where 255 is fully opaque. The value is never clamped, and
        /// each drawing path checks its own range before it builds a colour matrix.
        /// </summary>
        private int _alpha = 255;

        /// <summary>
        /// When true, OnPaint slices the state picture into a nine-part grid using Padding as
        /// border widths instead of stretching it, and it takes that path in every state.
        /// </summary>
        private bool _tileDrawing;
        public bool UseTileDrawing
        {
            get { return _tileDrawing; }
            set { _tileDrawing = value; }
        }

        /// <summary>
        /// Picture for the MouseOver state. Like the other two state pictures, it is disposed along
        /// with the button, so the button owns whatever image is assigned here.
        /// </summary>
        private Image _mouseOverImage;
        public Image MouseOverStateImage
        {
            get { return _mouseOverImage; }
            set { _mouseOverImage = value; }
        }

        private Image _pressedImage;
        /// <summary>
        /// The image that is used to draw the static background when the control
        /// is pressed with left mouse button.
        /// </summary>
        public Image PressedStateImage
        {
            get { return _pressedImage; }
            set { _pressedImage = value; }
        }

        private Image _selectedImage;
        /// <summary>
        /// The image that is used to draw the static background when the control
        /// is in seleced state.
        /// </summary>
        public Image SelectedStateImage
        {
            get { return _selectedImage; }
            set { _selectedImage = value; }
        }

        /// <summary>
        /// Holds the enum's zero value until first assigned. The mouse handlers treat Passive as
        /// the resting state and never move out of Selected themselves, so Selected lasts until
        /// code assigns another state.
        /// </summary>
        private ButtonState _state;

        /// <summary>
        /// Represents the state of Control.
        /// </summary>
        public ButtonState ButtonState
        {
            get { return _state; }
            set
            {
                // Assigning the current value does nothing: no event is raised and no repaint is
                // requested.
                if (_state != value)
                {
                    ButtonState oldState = _state;
                    _state = value;

                    // The event fires before Invalidate, and after the field is stored, so
                    // handlers already read the new value from ButtonState.
                    if (StateChanged != null)
                        StateChanged(this, new StateChangedEventArgs(oldState, _state));

                    this.Invalidate();
                }
            }
        }

        public StateButton()
        {
            // UserPaint sends all drawing to OnPaint, and double buffering keeps the repaint after
            // each state change from flickering.
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        public int AlphaBlendingLevel
        {
            get { return _alpha; }
            set
            {
                // Only a real change triggers Invalidate; the new level shows on the next paint.
                if (_alpha != value)
                {
                    _alpha = value;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// OnMouseEnter is overriden to notify the control's state.
        /// </summary>
        protected override void OnMouseEnter(EventArgs e)
        {
            // The base call comes first, so MouseEnter subscribers run before the state changes.
            base.OnMouseEnter(e);

            // Hover never replaces Selected, and a disabled button keeps its current state.
            if (this.Enabled && _state != ButtonState.Selected)
                this.ButtonState = ButtonState.MouseOver;

        }

        /// <summary>
        /// OnMouseLeave is overriden to notify the control's state.
        /// </summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);

            // Leaving returns any state other than Selected to Passive, Pressed included, and it
            // does so whether or not the button is enabled.
            if (_state != ButtonState.Selected)
                this.ButtonState = ButtonState.Passive;
        }

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            base.OnMouseDown(mevent);

            // Only the left button presses. A press starts from MouseOver when the button is
            // enabled, or from Passive as the condition stands; Selected is left unchanged.
            if (mevent.Button == MouseButtons.Left)
                if (((this.Enabled && _state == ButtonState.MouseOver) || (_state == ButtonState.Passive)))
                    this.ButtonState = ButtonState.Pressed;

        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);

            // Releasing the left button on an enabled control ends in Selected from any state, so
            // a click from MouseOver goes MouseOver, Pressed, Selected and raises StateChanged
            // twice.
            if (mevent.Button == MouseButtons.Left)
                if (this.Enabled && _state != ButtonState.Selected)
                    this.ButtonState = ButtonState.Selected;

        }

        /// <summary>
        /// Handles the OnPaint event of the control and invokes
        /// corresponding drawing methods of the given object.
        /// </summary>
        protected override void OnPaint(PaintEventArgs pevent)
        {
            // The stretched drawing runs only with tile drawing off and a picture for the current
            // state; with tile drawing on every state takes the tiled else branch.
            if (_tileDrawing == false && (_state == ButtonState.MouseOver && _mouseOverImage != null
                || (_state == ButtonState.Pressed && _pressedImage != null)
                || _state == ButtonState.Selected && _selectedImage != null))
            {
                // The background goes down first because UserPaint leaves the whole surface to
                // this method; the picture and the text are drawn over it.
                OnPaintBackground(pevent);

                // A disabled button shows only its background and faded text, with no state
                // picture.
                if (this.Enabled)
                {
                    // The branch condition guarantees that the current state has a non-null
                    // picture, so image is never null when it reaches DrawImage.
                    Image image = null;
                    switch (_state)
                    {
                        case ButtonState.MouseOver:
                            image = _mouseOverImage;
                            break;
                        case ButtonState.Pressed:
                            image = _pressedImage;
                            break;
                        case ButtonState.Selected:
                            image = _selectedImage;
                            break;
                    }

                    ImageAttributes imageAttrib = null;
                    // Only levels 0 to 254 build a matrix, so 255 and any value outside that range
                    // draw the picture opaque. The matrix scales just the alpha channel: a level
                    // of 128 multiplies each pixel's alpha by 128/255, about 0.5.
                    if ((_alpha < 255) & (_alpha >= 0))
                    {
                        imageAttrib = new ImageAttributes();
                        ColorMatrix colorMatrix = new ColorMatrix(new float[][]{                            
                                new float[] {1, 0, 0, 0, 0},
                                new float[] {0, 1, 0, 0, 0},
                                new float[] {0, 0, 1, 0, 0},
                                new float[] {0, 0, 0, ((float)_alpha / 255), 0},
                                new float[] {0, 0, 0, 0, 1}
                            });

                        imageAttrib.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                    }
                    // Stretches the whole picture into the client rectangle without keeping its
                    // aspect ratio; a null imageAttrib draws it unchanged.
                    pevent.Graphics.DrawImage(image, ClientRectangle, 0, 0,
                        image.Width, image.Height, GraphicsUnit.Pixel, imageAttrib);

                    // A new attribute set is built on every paint, so it is released right after
                    // use.
                    if (imageAttrib != null)
                        imageAttrib.Dispose();
                }

                // Text that doesn't fit the text rectangle is cut at a character boundary and ends
                // with an ellipsis.
                StringFormat format = new StringFormat();
                format.Trimming = StringTrimming.EllipsisCharacter;

                // Maps the nine ContentAlignment values onto StringFormat: Alignment sets the
                // horizontal position and LineAlignment the vertical one, with Near meaning left
                // or top and Far meaning right or bottom.
                switch (this.TextAlign)
                {
                    case ContentAlignment.BottomCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.BottomLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.BottomRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.MiddleCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.MiddleLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.MiddleRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.TopCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                    case ContentAlignment.TopLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                    case ContentAlignment.TopRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                }

                // On this path Padding only insets the text. For a 100 by 40 button with Padding 5
                // on all sides, the text box is (5, 5, 90, 30).
                RectangleF rectText = new RectangleF(this.Padding.Left, this.Padding.Top, this.Width - this.Padding.Horizontal, this.Height - this.Padding.Vertical);
                // Disabled text keeps the ForeColor hue at alpha 200 of 255, a slight fade rather
                // than a system grey.
                Color clr = this.Enabled ? this.ForeColor : Color.FromArgb(200, this.ForeColor);
                using (Brush brush = new SolidBrush(clr))
                {
                    pevent.Graphics.DrawString(this.Text, Font, brush, rectText, format);
                }
                format.Dispose();
            }
            else
            {
                // Without tile drawing, this branch is reached only when the current state has no
                // picture, Passive included, so the standard Button rendering is used.
                if (this._tileDrawing != true)
                {
                    base.OnPaint(pevent);
                    return;
                }

                // With tile drawing on, every state comes here. In Passive, or in a state with no
                // picture, image stays null and Draw returns at once, leaving only the background
                // and the text.
                OnPaintBackground(pevent);

                if (this.Enabled)
                {
                    Image image = null;
                    switch (this._state)
                    {
                        case ButtonState.MouseOver:
                            image = _mouseOverImage;
                            break;
                        case ButtonState.Pressed:
                            image = _pressedImage;
                            break;
                        case ButtonState.Selected:
                            image = _selectedImage;
                            break;
                    }
                    // Padding gives the nine-slice border widths in both the picture and the
                    // control, and Margin widens the drawn area outward on each side.
                    Draw(pevent.Graphics, image, 0, 0, this.Width, this.Height, this.Margin, this.Padding, this._alpha);
                }

                StringFormat format = new StringFormat();
                format.Trimming = StringTrimming.EllipsisCharacter;

                switch (this.TextAlign)
                {
                    case ContentAlignment.BottomCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.BottomLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.BottomRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Far;
                        break;
                    case ContentAlignment.MiddleCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.MiddleLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.MiddleRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Center;
                        break;
                    case ContentAlignment.TopCenter:
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                    case ContentAlignment.TopLeft:
                        format.Alignment = StringAlignment.Near;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                    case ContentAlignment.TopRight:
                        format.Alignment = StringAlignment.Far;
                        format.LineAlignment = StringAlignment.Near;
                        break;
                }

                // Padding is used for slicing here, so the text box spans the full width and
                // starts one pixel down, one pixel shorter than the button.
                RectangleF rectText = new RectangleF(0, 1f, this.Width, this.Height - 1);
                Color clr = this.Enabled ? this.ForeColor : Color.FromArgb(200, this.ForeColor);
                using (Brush brush = new SolidBrush(clr))
                {
                    pevent.Graphics.DrawString(this.Text, Font, brush, rectText, format);
                }
                format.Dispose();
            }
        }

        /// <summary>
        /// Static method that actually performs the tile drawing 
        /// in a graphics device context.
        /// </summary>
        public static void Draw(Graphics graphics,
            Image image,
            int x, int y,
            int cx, int cy,
            Padding margin, Padding padding, int alpha)
        {
            // With no picture, for example in Passive, nothing is painted.
            if (image == null)
                return;

            // Margin grows the target beyond the given rectangle. For example, Margin 3 on all
            // sides turns (0, 0, 100, 40) into (-3, -3, 106, 46).
            x -= margin.Left;
            y -= margin.Top;
            cx += (margin.Left + margin.Right);
            cy += (margin.Top + margin.Bottom);

            // Must be at least one pixel - tile drawing routines
            // are one pixel based.
            cx = Math.Max(cx, 1);
            // Example: a 30 by 20 picture with Padding 5 all round, drawn into a 100 by 40 target,
            // gives cxCenter 90, cyCenter 30, cxTileCenter 20 and cyTileCenter 10.
            cy = Math.Max(cy, 1);

            int paddingBottom = padding.Bottom;
            int paddingLeft = padding.Left;
            int paddingTop = padding.Top;
            int paddingRight = padding.Right;

            int cxCenter = cx - paddingLeft - paddingRight;
            int cyCenter = cy - paddingTop - paddingBottom;

            int cxTileCenter = image.Width - paddingLeft - paddingRight;
            // If Padding is as wide or as tall as the picture, the picture centre is zero or
            // negative, and the guards below skip every piece that would read from it.
            int cyTileCenter = image.Height - paddingTop - paddingBottom;

            // Top/Left corner
            if (paddingLeft > 0)
            {
                // Left column: the corners are copied at their own size, while the middle edge
                // stretches only vertically, e.g. source (0, 5, 5, 10) into target (0, 5, 5, 30).
                if (paddingTop > 0)
                {
                    TileBitmap(graphics, image,
                        x, y, //destinationX, destinationY
                        paddingLeft, paddingTop, // destinationWidth, destinationHeight 
                        0, 0, //Sourcex, sourcey
                        paddingLeft, paddingTop, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (cyTileCenter > 0)
                {
                    TileBitmap(graphics, image,
                        x, y + paddingTop, //destinationX, destinationY
                        paddingLeft, cyCenter, // destinationWidth, destinationHeight 
                        0, paddingTop, //Sourcex, sourcey
                        paddingLeft, cyTileCenter, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (paddingBottom > 0)
                {
                    TileBitmap(graphics, image,
                        x, y + paddingTop + cyCenter, //destinationX, destinationY
                        paddingLeft, paddingBottom, // destinationWidth, destinationHeight 
                        0, paddingTop + cyTileCenter, //Sourcex, sourcey
                        paddingLeft, paddingBottom, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }
            }

            // Top center
            if (cxTileCenter > 0)
            {
                // Middle column: the top and bottom edges stretch only horizontally, and the
                // centre cell stretches both ways, e.g. source (5, 5, 20, 10) fills target (5, 5,
                // 90, 30).
                if (paddingTop > 0)
                {
                    TileBitmap(graphics, image,
                        x + paddingLeft, y, //destinationX, destinationY
                        cxCenter, paddingTop, // destinationWidth, destinationHeight 
                        paddingLeft, 0, //Sourcex, sourcey
                        cxTileCenter, paddingTop, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (cyTileCenter > 0)
                {
                    TileBitmap(graphics, image,
                        x + paddingLeft, y + paddingTop, //destinationX, destinationY
                        cxCenter, cyCenter, // destinationWidth, destinationHeight 
                        paddingLeft, paddingTop, //Sourcex, sourcey
                        cxTileCenter, cyTileCenter, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (paddingBottom > 0)
                {
                    TileBitmap(graphics, image,
                        x + paddingLeft, y + paddingTop + cyCenter, //destinationX, destinationY
                        cxCenter, paddingBottom, // destinationWidth, destinationHeight 
                        paddingLeft, paddingTop + cyTileCenter, //Sourcex, sourcey
                        cxTileCenter, paddingBottom, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }
            }

            // Right Side
            if (paddingRight > 0)
            {
                // The right column sits flush with the target's right edge at x + cx -
                // paddingRight and reads from the picture's right border at paddingLeft +
                // cxTileCenter, which is 95 and 25 in the example.
                if (paddingTop > 0)
                {
                    // Top
                    TileBitmap(graphics, image,
                        x + cx - paddingRight, y, //destinationX, destinationY
                        paddingRight, paddingTop, // destinationWidth, destinationHeight 
                        paddingLeft + cxTileCenter, 0, //Sourcex, sourcey
                        paddingRight, paddingTop, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (cyTileCenter > 0)
                {
                    // Center
                    TileBitmap(graphics, image,
                        x + cx - paddingRight, y + paddingTop, //destinationX, destinationY
                        paddingRight, cyCenter, // destinationWidth, destinationHeight 
                        paddingLeft + cxTileCenter, paddingTop, //Sourcex, sourcey
                        paddingRight, cyTileCenter, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }

                if (paddingBottom > 0)
                {
                    // Bottom
                    TileBitmap(graphics, image,
                        x + cx - paddingRight, y + paddingTop + cyCenter, //destinationX, destinationY
                        paddingRight, paddingBottom, // destinationWidth, destinationHeight 
                        paddingLeft + cxTileCenter, paddingTop + cyTileCenter, //Sourcex, sourcey
                        paddingRight, paddingBottom, //sourcewidth, sourceheight
                        false, false, false, alpha);
                }
            }
        }

        /// <summary>
        /// Copies a source rectangle into a target rectangle. Draw passes false for all three
        /// flags, so each of its pieces is one stretched GDIPlusBlt. With both tile flags, it cuts
        /// the target into strips cySource high and sends each strip back through itself with
        /// specialtile set, which then tiles it horizontally. It always returns true.
        /// </summary>
        private static bool TileBitmap(Graphics graphics, Image image,
            int xDest, int yDest, int cxDest, int cyDest, //destination is where we're drawing
            int xSource, int ySource, int cxSource, int cySource, //the source bitmap position
            bool bHTile, //Do we need to set the bitmap horizontally
            bool bVTile, //Do we need to set the bitmap vertically
            bool specialtile, int alpha)
        {
            if (bHTile || bVTile)
            {
                int x;
                int cyMaxUnTiled = 0;
                int subCxDest = cxSource;
                int y;
                int cxMaxUnTiled;
                int subCyDest = cySource;

                if (bHTile && bVTile && !specialtile)
                {
                    // Example: cyDest 25 with cySource 10 gives strips of 10, 10 and 5 rows. The
                    // last strip passes cyDest 5 down, and specialtile then clamps cySource to 5,
                    // so only the picture's top five rows are used.
                    for (y = 0; (cyMaxUnTiled = cyDest - y) > 0;)
                    {
                        if (subCyDest > cyMaxUnTiled)
                            subCyDest = cyMaxUnTiled;

                        TileBitmap(graphics, image, xDest, yDest, cxDest, subCyDest, xSource, ySource, cxSource, cySource, true, true, true, alpha);
                        y += subCyDest;
                        yDest += subCyDest;
                    }
                }
                else if (bHTile)
                {
                    // Steps across the target in pieces cxSource wide, shortening the last piece
                    // to the columns left over. Each piece copies as many source columns as it is
                    // wide from the same xSource, so the picture repeats unscaled across while its
                    // height stretches from cySource to cyDest.
                    for (x = 0; (cxMaxUnTiled = cxDest - x) > 0; )
                    {
                        if (subCxDest > cxMaxUnTiled)
                            subCxDest = cxMaxUnTiled;

                        if (specialtile)
                        {
                            if (cxSource > cxDest)
                                cxSource = cxDest;
                            if (cySource > cyDest)
                                cySource = cyDest;
                        }

                        GDIPlusBlt(graphics, xDest, yDest, subCxDest, cyDest, image, xSource, ySource, subCxDest, cySource, alpha);
                        x += subCxDest;
                        xDest += subCxDest;
                    }
                }
                else if (bVTile)
                {
                    // The vertical counterpart: pieces cySource tall, each taking that many source
                    // rows at the full cxSource width, stretched to cxDest.
                    for (y = 0; (cyMaxUnTiled = cyDest - y) > 0; )
                    {
                        if (subCyDest > cyMaxUnTiled)
                            subCyDest = cyMaxUnTiled;

                        GDIPlusBlt(graphics, xDest, yDest, cxDest, subCyDest, image, xSource, ySource, cxSource, subCyDest, alpha);

                        y += subCyDest;
                        yDest += subCyDest;
                    }
                }
            }
            else
            {
                GDIPlusBlt(graphics, xDest, yDest, cxDest, cyDest, image, xSource, ySource, cxSource, cySource, alpha);
            }

            return true;

        }

        private static void GDIPlusBlt(Graphics graphics,
            int xDest, int yDest, int cxDest, int cyDest,
            Image image,
            int xSource, int ySource, int cxSource, int cySource, int alpha)
        {
            // Empty or inverted rectangles draw nothing, which makes the zero-sized pieces Draw
            // can produce harmless.
            if ((cxDest <= 0) || (cyDest <= 0))
                return;

            if ((cxSource <= 0) || (cySource <= 0))
                return;

            ImageAttributes imageAttrib = null;
            // Any level other than 255 scales alpha by alpha/255 here, unlike the stretched path,
            // which fades only for levels 0 to 254.
            if (alpha != 255)
            {
                imageAttrib = new ImageAttributes();
                ColorMatrix colorMatrix = new ColorMatrix(new float[][]{                            
                                new float[] {1, 0, 0, 0, 0},
                                new float[] {0, 1, 0, 0, 0},
                                new float[] {0, 0, 1, 0, 0},
                                new float[] {0, 0, 0, ((float)alpha / 255), 0},
                                new float[] {0, 0, 0, 0, 1}
                            });
                imageAttrib.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
            }

            // GraphicsUnit.Pixel makes the source rectangle count in picture pixels.
            graphics.DrawImage(image, new Rectangle(xDest, yDest, cxDest, cyDest), xSource, ySource, cxSource, cySource, GraphicsUnit.Pixel, imageAttrib);

            if (imageAttrib != null)
                imageAttrib.Dispose();
        }

        protected override void Dispose(bool disposing)
        {
            // Base disposal runs first. Then, on explicit disposal only, the three state pictures
            // are disposed, so a picture also used elsewhere can no longer be drawn afterwards.
            base.Dispose(disposing);

            if (disposing)
            {
                if (_mouseOverImage != null)
                    _mouseOverImage.Dispose();
                if (_pressedImage != null)
                    _pressedImage.Dispose();
                if (_selectedImage != null)
                    _selectedImage.Dispose();
            }
        }
    }
}
