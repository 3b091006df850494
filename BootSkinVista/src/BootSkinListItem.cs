/*
 * Draws one boot skin as a tile: the preview image in the top two thirds, the title in blue below
 * it and the author in a smaller font beneath. A selected tile gets a translucent light-blue fill
 * and border. The header and path, given to the constructor or set later through the properties,
 * also build a tooltip of title, author and path, which is rebuilt whenever either changes. The
 * tile owns its header and disposes of it along with itself.
 */
using System;
using System.Text;
using System.Web;
using System.Web.Services;
using System.Windows.Forms;
using Brinenor.BootSkinVista.SdBootLib;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace BootSkinVista
{
	public class BootSkinListItem : System.Windows.Forms.Control
	{
		ToolTip _toolTip;
		bool _selected = false;
		BootSkinHeader _fileHeader;
		string _path;

		public BootSkinListItem(string path, BootSkinHeader header) : base()
		{
			_path = path;
			_fileHeader = header;

			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			_toolTip = new ToolTip();
			if(_fileHeader != null)
				SetToolTip();
		}

		private void SetToolTip()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(_fileHeader.Title);
			sb.AppendLine("By: " + _fileHeader.Author);
			sb.Append(_path);
			_toolTip.SetToolTip(this, sb.ToString());
		}

		public bool Selected
		{
			get
			{
				return _selected;
			}
			set
			{
				// Repaints only on an actual change, so setting the same value again does no work.
				if(_selected != value)
				{
					_selected = value;
					Invalidate();
				}
			}
		}

		public BootSkinHeader Header
		{
			get
			{
				return _fileHeader;
			}
			set
			{
				_fileHeader = value;

				// A null header clears the tooltip instead of leaving the previous skin's details
				// showing.
				if(_fileHeader != null)
					SetToolTip();
				else
					_toolTip.SetToolTip(this, string.Empty);
			}
		}

		public string FilePath
		{
			get
			{
				return _path;
			}
			set
			{
				_path = value;
				// The tooltip needs the header's title and author, so without a header a new path
				// clears it instead of showing the path alone.
				if(_fileHeader != null)
					SetToolTip();
				else
					_toolTip.SetToolTip(this, string.Empty);
			}
		}
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			if(_selected)
			{
				using(Brush b = new SolidBrush(Color.FromArgb(128, Color.LightBlue)))
				{
					e.Graphics.FillRectangle(b, ClientRectangle);
				}
				using(Pen p = new Pen(Color.LightBlue, 2f))
				{
					e.Graphics.DrawRectangle(p, ClientRectangle);
				}
			}
			// The constructor and Header setter accept null; an item without a header draws only
			// its selection.
			if(_fileHeader == null)
				return;
			// The preview takes the top two thirds of the client area inside a 4-pixel margin; at
			// 120x90 it is 112x60 at (4,4).
			Rectangle r = new Rectangle(4, 4, Width - 8, (2 * (Height / 3)));
			e.Graphics.DrawImage(_fileHeader.PreviewImage, r);
			SizeF titleSize = e.Graphics.MeasureString(_fileHeader.Title, Font);
			// The author line uses a font four points smaller, and ellipsis trimming shortens long
			// titles and authors to the tile's width.
			using(Font authorFont = new Font(Font.FontFamily, Font.Size - 4))
			using(StringFormat sFormat = new StringFormat())
			{
				SizeF authorSize = e.Graphics.MeasureString(_fileHeader.Author, authorFont);
				// The title sits 10 pixels below the preview, and the author 4 pixels below the
				// title, each as tall as its measured text.
				RectangleF titleRect = new RectangleF(4, r.Bottom + 10, Width - 8, titleSize.Height);
				sFormat.LineAlignment = StringAlignment.Center;
				sFormat.Trimming = StringTrimming.EllipsisCharacter;
				using(Brush b = new SolidBrush(Color.FromArgb(40, 90, 170)))
				{
					e.Graphics.DrawString(_fileHeader.Title, Font, b, titleRect, sFormat);
				}
				using(Brush b = new SolidBrush(ForeColor))
				{
					e.Graphics.DrawString(_fileHeader.Author, authorFont, b, new RectangleF(4, titleRect.Bottom + 4, Width - 8, authorSize.Height), sFormat);
				}
			}
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose (disposing);
			// Disposing of the item also disposes of its header, so a header must not be shared
			// with another item that is still in use.
			if(disposing && _fileHeader != null)
				_fileHeader.Dispose();
		}
	}
}
