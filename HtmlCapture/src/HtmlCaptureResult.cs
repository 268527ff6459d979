/*
 * Outcome codes numbered from zero; OnComplete passes one to its completion handler.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureResult
  {
    HCR_SUCCESS,
    HCR_NAVIGATE_ERROR,
    HCR_SNAP_ERROR,
    HCR_TIMEOUT,
    HCR_USER_INTERRUPT
  }
}
