/*
 * Prepares a blank white drawing surface by making a bitmap of the given size and painting it
 * white.
 */
using System.Drawing;

internal sealed class WhiteCanvas : RenderTarget
{
  private Graphics graphics;

  public override void __n1e5a93125c4b8f5790b3ca34(float width, float height)
  {
    // Fractional sizes are truncated by the int casts, so 10.9 by 5.2 gives a 10 by 5 bitmap.
    Bitmap image = new Bitmap((int) width, (int) height);
    graphics = Graphics.FromImage((Image) image);
    graphics.FillRectangle(Brushes.White, new Rectangle(0, 0, (int) width, (int) height));
  }
}
