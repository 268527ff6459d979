/*
 * TIFF encoder choices; reordering members shifts their implicit zero-based numeric values.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureTiffEncoder
  {
    HCTE_AUTO,
    HCTE_NONE,
    HCTE_CCITTRLE,
    HCTE_CCITTFAX3,
    HCTE_CCITTFAX4,
    HCTE_LZW,
    HCTE_OJPEG,
    HCTE_JPEG
  }
}
