/*
 * Names the four corners of a polygon clockwise from top left.
 */
namespace Zalbevio.Remark.Cloud.Vision.Results {
  internal enum PolyCorners {
    TopLeft,
    TopRight,
    BottomRight,
    BottomLeft
  }
}
