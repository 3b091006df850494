/*
 * Tests for the custom controls run their protected handlers through reflection with no window
 * shown, then check the events they raise or the pixels they paint into a bitmap. One test runs a
 * StateButton through a series of mouse events. One checks that StateButton.Draw keeps picture
 * corners at their own size while it stretches the rest. One checks where TransparentRichTextBox
 * places its text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace BootSkinVista.Tests
{
	public class ControlTests
	{
		/// <summary>
		/// Calls the non-public instance method of that name on the control, with e as its only
		/// argument, so a handler such as OnPaint or OnMouseDown runs as though Windows Forms had
		/// raised the event.
		/// </summary>
		internal static void Raise(Control control, string handler, EventArgs e)
		{
			control.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
		}

		[Fact]
		public void StateButtonReportsRealChangesOnlyAndKeepsSelectedUnderHover()
		{
			using (StateButton button = new StateButton())
			{
				List<string> changes = new List<string>();
				button.StateChanged += (sender, e) => changes.Add(e.OldState + ">" + e.NewState);
				MouseEventArgs left = new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0);

				Raise(button, "OnMouseEnter", EventArgs.Empty);
				Raise(button, "OnMouseEnter", EventArgs.Empty);
				Raise(button, "OnMouseDown", left);
				Raise(button, "OnMouseUp", left);
				Raise(button, "OnMouseLeave", EventArgs.Empty);
				Raise(button, "OnMouseEnter", EventArgs.Empty);
				Raise(button, "OnMouseDown", left);

				// The second enter adds no entry, and neither do the leave, enter and down that
				// follow the release. So only three changes are expected, and the button must end
				// Selected even while hovered and pressed again.
				Assert.Equal(new[] { "Passive>MouseOver", "MouseOver>Pressed", "Pressed>Selected" }, changes);
				Assert.Equal(ButtonState.Selected, button.ButtonState);
			}
		}

		[Fact]
		public void TileDrawingKeepsTheCornersAndAppliesAlpha()
		{
			// 9x9 picture: 3-pixel borders, a red top-left and blue bottom-right corner, a green middle.
			using (Bitmap picture = new Bitmap(9, 9))
			using (Bitmap target = new Bitmap(60, 40))
			{
				using (Graphics g = Graphics.FromImage(picture))
				{
					g.Clear(Color.White);
					g.FillRectangle(Brushes.Red, 0, 0, 3, 3);
					g.FillRectangle(Brushes.Blue, 6, 6, 3, 3);
					g.FillRectangle(Brushes.Lime, 3, 3, 3, 3);
				}
				using (Graphics g = Graphics.FromImage(target))
					StateButton.Draw(g, picture, 0, 0, 60, 40, Padding.Empty, new Padding(3), 255);

				// Drawn into 60x40, the 3x3 corners keep their size: red covers 0..2 and blue
				// covers 57..59 by 37..39. If the whole picture were stretched by 60/9, red would
				// reach about x=20 and (8,1) would be red. Here the top edge is filled from the
				// white strip between the corners instead.
				Assert.Equal(Color.Red.ToArgb(), target.GetPixel(1, 1).ToArgb());
				Assert.Equal(Color.White.ToArgb(), target.GetPixel(8, 1).ToArgb());
				Assert.Equal(Color.Blue.ToArgb(), target.GetPixel(58, 38).ToArgb());
				Assert.Equal(Color.Lime.ToArgb(), target.GetPixel(30, 20).ToArgb());

				using (Graphics g = Graphics.FromImage(target))
				{
					g.Clear(Color.Transparent);
					StateButton.Draw(g, picture, 0, 0, 60, 40, Padding.Empty, new Padding(3), 128);
				}
				// On a target cleared to transparent, an alpha of 128 leaves the middle at about
				// half opacity; the range allows for rounding.
				Assert.InRange(target.GetPixel(30, 20).A, 126, 130);

				// A button with tile drawing on tiles its Selected picture too: the top edge next to
				// the red corner stays white instead of stretching the corner.
				using (StateButton button = new StateButton())
				using (Graphics g = Graphics.FromImage(target))
				{
					button.Size = target.Size;
					button.Margin = Padding.Empty;
					button.Padding = new Padding(3);
					button.UseTileDrawing = true;
					button.SelectedStateImage = (Bitmap)picture.Clone();
					button.ButtonState = ButtonState.Selected;
					Raise(button, "OnPaint", new PaintEventArgs(g, button.ClientRectangle));
				}
				Assert.Equal(Color.White.ToArgb(), target.GetPixel(8, 1).ToArgb());
			}
		}

		[Fact]
		public void TransparentRichTextBoxPlacesItsTextByAlignmentAndLineAlignment()
		{
			using (TransparentRichTextBox box = new TransparentRichTextBox())
			using (Bitmap bitmap = new Bitmap(200, 60))
			{
				box.Size = bitmap.Size;
				box.Text = "WW";
				box.ForeColor = Color.Black;
				box.Alignment = StringAlignment.Far;
				box.LineAlignment = StringAlignment.Near;
				using (Graphics g = Graphics.FromImage(bitmap))
					Raise(box, "OnPaint", new PaintEventArgs(g, box.ClientRectangle));

				// A new Bitmap starts fully transparent, so any pixel with alpha above zero is ink
				// from the text. With Far alignment and Near line alignment, all of that ink must
				// fall in the right half (x > 100) and the top half (y < 30) of the 200x60 box.
				Point[] ink = (from x in Enumerable.Range(0, 200) from y in Enumerable.Range(0, 60)
							   where bitmap.GetPixel(x, y).A > 0 select new Point(x, y)).ToArray();
				Assert.NotEmpty(ink);
				Assert.All(ink, p => Assert.True(p.X > 100 && p.Y < 30, p.ToString()));
			}
		}
	}
}
