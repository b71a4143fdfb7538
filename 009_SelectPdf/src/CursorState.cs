/*
 * Reference type holding a PointF position plus float rotation and scale, all zero when new.
 */
using System.Drawing;

#nullable disable
internal sealed class CursorState
{
  internal PointF Position;
  internal float Rotation;
  internal float Scale;
}
