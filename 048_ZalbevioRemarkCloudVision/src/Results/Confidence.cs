/*
 * Gives the name None to -1, the confidence value meaning not yet set.
 */
namespace Zalbevio.Remark.Cloud.Vision.Results {
  public enum Confidence {
    None = -1
  }
}
