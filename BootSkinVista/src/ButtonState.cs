/*
 * Names the four visual states a button can be drawn in, numbered 0 to 3.
 */
namespace BootSkinVista
{
	public enum ButtonState
	{
		Passive = 0,
		MouseOver = 1,
		Pressed = 2,
		Selected = 3,
	}
}
