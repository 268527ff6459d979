/*
 * Thumbnail fit choices, numbered implicitly from zero in declaration order.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureThumbFitMode
  {
    HCTFM_FIT_EXACTLY,
    HCTFM_FIT_TO_PAGE,
    HCTFM_FIT_TO_WIDTH,
    HCTFM_FIT_TO_WIDTH_CROP,
    HCTFM_FIT_TO_HEIGHT,
    HCTFM_FIT_TO_HEIGHT_CROP
  }
}
