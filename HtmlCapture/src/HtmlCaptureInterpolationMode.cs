/*
 * Names interpolation choices; each value equals its zero-based declaration position.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureInterpolationMode
  {
    HCIM_BILINEAR,
    HCIM_NEAREST,
    HCIM_BICUBIC
  }
}
