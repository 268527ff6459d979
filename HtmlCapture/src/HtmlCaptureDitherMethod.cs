/*
 * Lists dither choices; members take implicit values from zero in declaration order.
 */
namespace HtmlCapture
{
  public enum HtmlCaptureDitherMethod
  {
    HCDM_FLOYD_STEINBERG,
    HCDM_ORDERED,
    HCDM_BURKES,
    HCDM_STUCKI,
    HCDM_JARVIS_JUDICE_NINKE,
    HCDM_SIERRA,
    HCDM_STEVENSON_ARCE,
    HCDM_BAYER,
    HCDM_NONE
  }
}
