/*
 * Names GIF encoder choices, numbered from zero in the order declared.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureGifEncoder
  {
    HCGE_LZW,
    HCGE_NONE,
    HCGE_RLE
  }
}
