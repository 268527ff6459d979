/*
 * Declares a managed wrapper over a registered COM class: constructing it makes the runtime create
 * the COM object named by the Guid, and each extern member is supplied by the runtime, which
 * forwards the call to that object and converts arguments and results between .NET and COM types.
 * The members fall into three groups. Some set and read options. Some start a snap from a URL, an
 * HTML string, an IDispatch object or the previous input. The rest read back or write out the
 * result as a file, bytes, a handle, a size, document data or pages of a PDF or TIFF. The class
 * has no fields, so every option and result lives inside the COM object and is shared by all calls
 * on the same instance, but not across instances. No managed code here checks the order of calls.
 * Notifications come back through the five events, and the ISnapShooter members at the end repeat
 * the public ones for calls made through that interface.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace HtmlCapture
{

  /// <summary>
  /// No class interface is generated for this type. COM clients reach it only through the
  /// interfaces listed below, and the order of those interfaces matters to the runtime.
  /// </summary>
  [ClassInterface(ClassInterfaceType.None)]
  [ComSourceInterfaces(typeof (_ISnapShooterEvents))]
  [TypeLibType(TypeLibTypeFlags.FCanCreate)]
  [Guid("393826F4-98DF-4F12-9C54-7F758F4C0DE9")]
  [ComImport]
  public class SnapShooterClass : ISnapShooter2, SnapShooter, _ISnapShooterEvents_Event, ISnapShooter
  {
    /// <summary>
    /// The events taken on from _ISnapShooterEvents_Event; its event provider serves them.
    /// </summary>
    public virtual extern event _ISnapShooterEvents_OnCompleteEventHandler OnComplete;

    /// <summary>
    /// Adding a handler with += goes through the event provider, which connects a sink to the COM
    /// object. The handler stays referenced from the COM side until it is removed with -=, and it
    /// runs on whichever thread COM delivers the callback.
    /// </summary>
    public virtual extern event _ISnapShooterEvents_OnErrorEventHandler OnError;

    /// <summary>
    /// Each raised event calls every attached handler in turn. The delegate type fixes the
    /// arguments the COM side passes in, so it must match the source interface exactly.
    /// </summary>
    public virtual extern event _ISnapShooterEvents_OnStatusTextChangeEventHandler OnStatusTextChange;

    public virtual extern event _ISnapShooterEvents_OnProgressChangeEventHandler OnProgressChange;

    /// <summary>
    /// Like the four events above, this one does nothing until a handler is attached, because the
    /// sink is only connected on the first +=.
    /// </summary>
    public virtual extern event _ISnapShooterEvents_OnDrawEventHandler OnDraw;

    /// <summary>
    /// String arguments are marshaled as BSTRs. The runtime allocates a BSTR copy for the call and
    /// frees it afterwards, and a null string arrives as a null BSTR. No member uses PreserveSig,
    /// so a failing HRESULT from the COM object is thrown as an exception, usually COMException.
    /// </summary>
    [DispId(101)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetRenderingEngine([MarshalAs(UnmanagedType.BStr), In] string strEngine);

    /// <summary>
    /// The runtime copies the returned BSTR into a new managed string and frees the native one. A
    /// null BSTR comes back as null, so callers should allow for that.
    /// </summary>
    [DispId(102)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetRenderingEngine();

    /// <summary>
    /// The value goes straight to the COM object. The wrapper keeps no copy, so GetReferer reads
    /// back whatever the object stored, not a managed cache.
    /// </summary>
    [DispId(103)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetReferer([MarshalAs(UnmanagedType.BStr), In] string strReferer);

    [DispId(104)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetReferer();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(105)]
    public virtual extern void SetUserAgent([MarshalAs(UnmanagedType.BStr), In] string strUserAgent);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(106)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetUserAgent();

    /// <summary>
    /// The headers travel as one string. How it is split into separate headers is decided by the
    /// COM object, not here.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(107)]
    public virtual extern void SetCustomHeaders([MarshalAs(UnmanagedType.BStr), In] string strHeaders);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(108)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetCustomHeaders();

    /// <summary>
    /// User name and password are passed together in one call, and GetAccessCredential returns them
    /// as a pair.
    /// </summary>
    [DispId(109)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetAccessCredential([MarshalAs(UnmanagedType.BStr), In] string strUserName, [In, MarshalAs(UnmanagedType.BStr)] string strPassword);
    /// <summary>
    /// Both out strings are filled from BSTRs the COM object allocates. The runtime converts and
    /// frees them, and either may be null.
    /// </summary>
    [DispId(110)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetAccessCredential([MarshalAs(UnmanagedType.BStr)] out string strUserName, [MarshalAs(UnmanagedType.BStr)] out string strPassword);

    /// <summary>
    /// nPort is a 32-bit int passed by value, so the type itself accepts 0 or negative numbers. Any
    /// range check happens in the COM object, if at all.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(111)]
    public virtual extern void SetProxy([MarshalAs(UnmanagedType.BStr), In] string strHost, [In] int nPort, [MarshalAs(UnmanagedType.BStr), In] string strUserName, [MarshalAs(UnmanagedType.BStr), In] string strPassword);
    /// <summary>
    /// The four out values come back in the same order SetProxy takes them: host, port, user name,
    /// password.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(112)]
    public virtual extern void GetProxy([MarshalAs(UnmanagedType.BStr)] out string strHost, out int nPort, [MarshalAs(UnmanagedType.BStr)] out string strUserName, [MarshalAs(UnmanagedType.BStr)] out string strPassword);

    /// <summary>
    /// Unlike SetClipRect, whose last two arguments are width and height, all four values here are
    /// sides, in the order left, top, right, bottom.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(113)]
    public virtual extern void SetMargins([In] int nLeft, [In] int nTop, [In] int nRight, [In] int nBottom);
    [DispId(114)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetMargins(out int nLeft, out int nTop, out int nRight, out int nBottom);

    /// <summary>
    /// Each component is a byte, so every channel is limited to 0–255 by the type; for example
    /// (255, 255, 255) is passed as three full channels.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(115)]
    public virtual extern void SetMarginColor([In] byte nRed, [In] byte nGreen, [In] byte nBlue);
    [DispId(116)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetMarginColor(out byte nRed, out byte nGreen, out byte nBlue);

    /// <summary>
    /// CreatePDF, AddImageToPDF and ClosePDF work on a document held open inside the COM object
    /// between calls. Nothing in the wrapper tracks whether one is open.
    /// </summary>
    [DispId(117)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void CreatePDF([MarshalAs(UnmanagedType.BStr), In] string strFileName);
    /// <summary>
    /// This takes no arguments, so what it adds comes from the COM object's current state rather
    /// than from anything the caller passes.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(118)]
    public virtual extern void AddImageToPDF();
    /// <summary>
    /// Takes no file name; it acts on the document named in the earlier CreatePDF call on this
    /// instance.
    /// </summary>
    [DispId(119)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void ClosePDF();

    /// <summary>
    /// This is the stepwise counterpart of SaveMultiPageTiff. Pages are added one call at a time
    /// with AddImageToTiff rather than cut from one image by a page height.
    /// </summary>
    [DispId(120)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void CreateTiff([MarshalAs(UnmanagedType.BStr), In] string strFileName);
    /// <summary>
    /// The only argument is the bLastPage flag, marshaled as a VARIANT_BOOL, the default for bool
    /// in COM interop. As with AddImageToPDF, the image itself comes from the object's state.
    /// </summary>
    [DispId(121)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void AddImageToTiff([In] bool bLastPage);
    [DispId(122)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void CloseTiff();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(123)]
    public virtual extern void ClearCustomCookies();

    /// <summary>
    /// Returns the options as one string, the same type RestoreOptions accepts. Its layout is
    /// defined by the COM object, so callers should pass it back unchanged rather than build it
    /// themselves.
    /// </summary>
    [DispId(124)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string SaveOptions();

    [DispId(125)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void RestoreOptions([MarshalAs(UnmanagedType.BStr), In] string strOptions);

    /// <summary>
    /// The result is marshaled as a VARIANT and converted to the matching managed type. VT_EMPTY
    /// becomes null, so callers must check for null and cast the value themselves.
    /// </summary>
    [DispId(126)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Struct)]
    public virtual extern object GetAttributeValue([MarshalAs(UnmanagedType.BStr), In] string strName);

    /// <summary>
    /// Unlike SetThumbSize's bool, the fit mode is an enum, marshaled as its underlying integer
    /// value. A number outside the enum's named values still crosses unchanged.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(127)]
    public virtual extern void SetThumbSize2([In] int nWidth, [In] int nHeight, [In] HtmlCaptureThumbFitMode nFitMode);
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(128)]
    public virtual extern void GetThumbSize2(out int pWidth, out int pHeight, out HtmlCaptureThumbFitMode pFitMode);
    /// <summary>
    /// The declared result is the COM method's retval. The native return itself is treated as an
    /// HRESULT, so failures arrive as exceptions and only non-failing outcomes are seen as
    /// HtmlCaptureResult values.
    /// </summary>
    [DispId(1)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern HtmlCaptureResult SnapUrl([In][MarshalAs(UnmanagedType.BStr)] string strUrl);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern HtmlCaptureResult SnapHtmlString([MarshalAs(UnmanagedType.BStr), In] string strHtml);

    /// <summary>
    /// Takes no input, so it depends on the URL, HTML or browser object the COM object kept from an
    /// earlier snap on this instance.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern HtmlCaptureResult ReSnap();

    /// <summary>
    /// The argument is marshaled as an IDispatch pointer. The object passed must expose IDispatch,
    /// such as another COM object or a COM-visible managed object, or marshaling fails before the
    /// call.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(73)]
    public virtual extern HtmlCaptureResult SnapWebBrowser([MarshalAs(UnmanagedType.IDispatch), In] object pWebBrowser);
    /// <summary>
    /// This is a separate call on the same object. Whether it can interrupt a snap in progress
    /// depends on how the COM object dispatches calls, which the wrapper does not change.
    /// </summary>
    [DispId(4)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void Stop();

    /// <summary>
    /// The bool result is a VARIANT_BOOL converted to true or false. A failing HRESULT is thrown
    /// instead of returning false.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    public virtual extern bool SaveImage([In] [MarshalAs(UnmanagedType.BStr)] string strFileName);

    /// <summary>
    /// The format string chooses the encoding. The VARIANT result, when it holds a SAFEARRAY,
    /// arrives as a managed array of the element type, and it comes back null when empty.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    [return: MarshalAs(UnmanagedType.Struct)]
    public virtual extern object GetImageBytes([MarshalAs(UnmanagedType.BStr), In] string strFormat);

    /// <summary>
    /// The handle value is returned as a plain 32-bit int. APIs that expect a handle need it
    /// wrapped, for example as new IntPtr(value).
    /// </summary>
    [DispId(7)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern int GetBmpHandle();
    [DispId(8)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern int GetEmfHandle();
    /// <summary>
    /// Both dimensions come back through out parameters in one call, width first.
    /// </summary>
    [DispId(9)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetImageSize(out int pWidth, out int pHeight);

    /// <summary>
    /// Writes the whole file in one call, splitting by nPageHeight. For example, with a
    /// 3000-pixel-high image and nPageHeight 1000, the division yields three pages, though the
    /// exact rule is inside the COM object.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(74)]
    public virtual extern bool SaveMultiPageTiff([MarshalAs(UnmanagedType.BStr), In] string strFileName, [In] int nPageHeight);

    /// <summary>
    /// The units of the timeout are set by the COM object; the wrapper only moves the int.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(10)]
    public virtual extern int GetTimeOut();
    [DispId(11)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetTimeOut([In] int nTimeOut);

    [DispId(12)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern int GetDelayTime();
    [DispId(13)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetDelayTime([In] int nDelayTime);

    /// <summary>
    /// The ratio crosses as a 32-bit float, so very precise values are rounded to single precision.
    /// </summary>
    [DispId(14)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern float GetZoomRatio();
    [DispId(15)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetZoomRatio([In] float fZoomRatio);

    /// <summary>
    /// Each Get/Set bool pair here and below crosses as VARIANT_BOOL, where true is -1 on the
    /// native side. The runtime handles the conversion.
    /// </summary>
    [DispId(16)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetActiveXEnabled();
    [DispId(17)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetActiveXEnabled([In] bool bEnabled);

    [DispId(18)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetImageEnabled();
    [DispId(19)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetImageEnabled([In] bool bEnabled);

    [DispId(20)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetJavaEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(21)]
    public virtual extern void SetJavaEnabled([In] bool bEnabled);

    [DispId(22)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetScriptEnabled();
    [DispId(23)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetScriptEnabled([In] bool bEnabled);

    [DispId(24)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetVideoEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(25)]
    public virtual extern void SetVideoEnabled([In] bool bEnabled);

    /// <summary>
    /// Width and height come back together through out parameters, in the same order
    /// SetMinBrowserSize takes them.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(26)]
    public virtual extern void GetMinBrowserSize(out int pWidth, out int pHeight);
    [DispId(27)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetMinBrowserSize([In] int nWidth, [In] int nHeight);

    /// <summary>
    /// Out order is left, top, width, height, matching SetClipRect.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(28)]
    public virtual extern void GetClipRect(out int pLeft, out int pTop, out int pWidth, out int pHeight);
    [DispId(29)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetClipRect([In] int nLeft, [In] int nTop, [In] int nWidth, [In] int nHeight);

    /// <summary>
    /// Reads the older form of the thumbnail setting, with a bool for keeping ratio. GetThumbSize2
    /// reports the enum-based form.
    /// </summary>
    [DispId(30)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetThumbSize(out int pWidth, out int pHeight, out bool pKeepRatio);
    [DispId(31)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetThumbSize([In] int nWidth, [In] int nHeight, [In] bool bKeepRatio);

    /// <summary>
    /// Bits per pixel cross as a plain int; any allowed values are decided by the COM object.
    /// </summary>
    [DispId(32)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern int GetBpp();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(33)]
    public virtual extern void SetBpp([In] int nBpp);

    /// <summary>
    /// Horizontal and vertical DPI are separate, so non-square pixels can be expressed.
    /// </summary>
    [DispId(34)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void GetDPI(out int pDpiX, out int pDpiY);
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(35)]
    public virtual extern void SetDPI([In] int nDpiX, [In] int nDpiY);

    /// <summary>
    /// Quality is a byte, so only 0–255 can be passed. Any narrower scale is applied by the COM
    /// object.
    /// </summary>
    [DispId(36)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern byte GetJpegQuality();
    [DispId(37)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetJpegQuality([In] byte nQuality);

    /// <summary>
    /// Encoder and method enums here and below cross as their underlying integers, so the managed
    /// enums must keep the same numeric values as the COM type library.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(38)]
    public virtual extern HtmlCaptureTiffEncoder GetTiffEncoder();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(39)]
    public virtual extern void SetTiffEncoder([In] HtmlCaptureTiffEncoder nEncoder);

    [DispId(40)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern HtmlCaptureGifEncoder GetGifEncoder();
    [DispId(41)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetGifEncoder([In] HtmlCaptureGifEncoder nEncoder);

    [DispId(44)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern HtmlCaptureDitherMethod GetDitherMethod();
    [DispId(45)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetDitherMethod([In] HtmlCaptureDitherMethod nMethod);

    /// <summary>
    /// The threshold is an int with no range set by the type.
    /// </summary>
    [DispId(46)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern int GetThreshold();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(47)]
    public virtual extern void SetThreshold([In] int nThreshold);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(48)]
    public virtual extern bool GetErrorDiffusion();
    [DispId(49)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetErrorDiffusion([In] bool bErrorDiff);

    [DispId(50)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetOptimalPalette();
    [DispId(51)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetOptimalPalette([In] bool bOptimalPal);

    [DispId(52)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetGrayScale();
    [DispId(53)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetGrayScale([In] bool bGrayScale);

    [DispId(54)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern bool GetBlackAndWhite();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(55)]
    public virtual extern void SetBlackAndWhite([In] bool bBAndW);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(56)]
    public virtual extern HtmlCaptureInterpolationMode GetInterpolationMode();
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(57)]
    public virtual extern void SetInterpolationMode([In] HtmlCaptureInterpolationMode nMode);

    /// <summary>
    /// Reads document data the COM object kept from the last snap. The string is copied out of a
    /// BSTR and may be null.
    /// </summary>
    [DispId(58)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetDocumentTitle();

    [DispId(59)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetDocumentSource();

    /// <summary>
    /// The links come back as a VARIANT converted to a managed object, often an array when the
    /// VARIANT holds a SAFEARRAY. Callers must cast it and allow for null.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Struct)]
    [DispId(60)]
    public virtual extern object GetDocumentLinks();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(61)]
    [return: MarshalAs(UnmanagedType.Struct)]
    public virtual extern object GetDocumentFrames();

    [DispId(62)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetDocumentText();

    /// <summary>
    /// An IDispatch result becomes a runtime-callable wrapper that keeps the COM object alive until
    /// the wrapper is collected or released.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    [DispId(63)]
    public virtual extern object GetHtmlDocument();

    [DispId(64)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetStartupScript();
    /// <summary>
    /// The script text is passed as a BSTR; when or how it runs is decided by the COM object.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(65)]
    public virtual extern void SetStartupScript([MarshalAs(UnmanagedType.BStr), In] string strScript);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(66)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetCookies();
    /// <summary>
    /// strUrl has no [In] attribute, but a by-value string is marshaled in only, so it behaves the
    /// same as the [In] arguments elsewhere.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(67)]
    public virtual extern void SetCookies([MarshalAs(UnmanagedType.BStr)] string strUrl, [MarshalAs(UnmanagedType.BStr), In] string strCookies);

    /// <summary>
    /// Both the index and the value are strings. The meaning of each index is defined only by the
    /// COM object.
    /// </summary>
    [DispId(68)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx);
    [DispId(69)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx, [In][MarshalAs(UnmanagedType.BStr)] string newVal);

    /// <summary>
    /// Both strings are passed together as BSTRs in one call; there is no matching getter here.
    /// </summary>
    [DispId(70)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetRegInfo([MarshalAs(UnmanagedType.BStr), In] string strUserName, [MarshalAs(UnmanagedType.BStr), In] string strRegCode);

    [DispId(71)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetPostData();
    /// <summary>
    /// The post data crosses as a BSTR, so it is UTF-16 text on the native side and cannot carry
    /// arbitrary bytes unchanged.
    /// </summary>
    [DispId(72)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void SetPostData([MarshalAs(UnmanagedType.BStr), In] string strPostData);

    /// <summary>
    /// These are explicit implementations of ISnapShooter. A call made through an ISnapShooter
    /// reference lands here rather than on the public members of the same name, and the runtime
    /// routes it through that interface's vtable to the same COM object.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureResult ISnapShooter.SnapUrl([In][MarshalAs(UnmanagedType.BStr)] string strUrl);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureResult ISnapShooter.SnapHtmlString([MarshalAs(UnmanagedType.BStr), In] string strHtml);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureResult ISnapShooter.ReSnap();

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureResult ISnapShooter.SnapWebBrowser([MarshalAs(UnmanagedType.IDispatch), In] object pWebBrowser);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.Stop();

    /// <summary>
    /// The marshaling attributes repeat those on the public SaveImage. The interface path converts
    /// arguments the same way, so any change to one signature must be mirrored in the other.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.SaveImage([In][MarshalAs(UnmanagedType.BStr)] string strFileName);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Struct)]
    extern object ISnapShooter.GetImageBytes([MarshalAs(UnmanagedType.BStr), In] string strFormat);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetBmpHandle();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetEmfHandle();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.GetImageSize(out int pWidth, out int pHeight);

    /// <summary>
    /// Same split-by-page-height call as the public member, reached only through ISnapShooter.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.SaveMultiPageTiff([MarshalAs(UnmanagedType.BStr), In] string strFileName, [In] int nPageHeight);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetTimeOut();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetTimeOut([In] int nTimeOut);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetDelayTime();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetDelayTime([In] int nDelayTime);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern float ISnapShooter.GetZoomRatio();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetZoomRatio([In] float fZoomRatio);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetActiveXEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetActiveXEnabled([In] bool bEnabled);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetImageEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetImageEnabled([In] bool bEnabled);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetJavaEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetJavaEnabled([In] bool bEnabled);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetScriptEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetScriptEnabled([In] bool bEnabled);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetVideoEnabled();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetVideoEnabled([In] bool bEnabled);

    /// <summary>
    /// The out parameters follow the same order as the public members, so results are identical
    /// whichever path is used.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.GetMinBrowserSize(out int pWidth, out int pHeight);
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetMinBrowserSize([In] int nWidth, [In] int nHeight);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.GetClipRect(out int pLeft, out int pTop, out int pWidth, out int pHeight);
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetClipRect([In] int nLeft, [In] int nTop, [In] int nWidth, [In] int nHeight);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.GetThumbSize(out int pWidth, out int pHeight, out bool pKeepRatio);
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetThumbSize([In] int nWidth, [In] int nHeight, [In] bool bKeepRatio);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetBpp();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetBpp([In] int nBpp);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.GetDPI(out int pDpiX, out int pDpiY);
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetDPI([In] int nDpiX, [In] int nDpiY);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern byte ISnapShooter.GetJpegQuality();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetJpegQuality([In] byte nQuality);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureTiffEncoder ISnapShooter.GetTiffEncoder();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetTiffEncoder([In] HtmlCaptureTiffEncoder nEncoder);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureGifEncoder ISnapShooter.GetGifEncoder();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetGifEncoder([In] HtmlCaptureGifEncoder nEncoder);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureDitherMethod ISnapShooter.GetDitherMethod();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetDitherMethod([In] HtmlCaptureDitherMethod nMethod);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern int ISnapShooter.GetThreshold();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetThreshold([In] int nThreshold);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetErrorDiffusion();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetErrorDiffusion([In] bool bErrorDiff);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetOptimalPalette();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetOptimalPalette([In] bool bOptimalPal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetGrayScale();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetGrayScale([In] bool bGrayScale);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern bool ISnapShooter.GetBlackAndWhite();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetBlackAndWhite([In] bool bBAndW);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern HtmlCaptureInterpolationMode ISnapShooter.GetInterpolationMode();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetInterpolationMode([In] HtmlCaptureInterpolationMode nMode);

    /// <summary>
    /// BStr results here are copied and freed by the runtime just as on the public path.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetDocumentTitle();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetDocumentSource();

    /// <summary>
    /// The VARIANT results on this interface path also arrive as managed objects that may be null.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Struct)]
    extern object ISnapShooter.GetDocumentLinks();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Struct)]
    extern object ISnapShooter.GetDocumentFrames();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetDocumentText();

    /// <summary>
    /// The IDispatch result returns a separate runtime-callable wrapper to the caller, as on the
    /// public path.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    extern object ISnapShooter.GetHtmlDocument();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetStartupScript();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetStartupScript([MarshalAs(UnmanagedType.BStr), In] string strScript);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetCookies();
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetCookies([MarshalAs(UnmanagedType.BStr)] string strUrl, [MarshalAs(UnmanagedType.BStr), In] string strCookies);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx);
    /// <summary>
    /// Both strings cross as BSTRs, matching the public SetReserved.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx, [MarshalAs(UnmanagedType.BStr), In] string newVal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetRegInfo([MarshalAs(UnmanagedType.BStr), In] string strUserName, [MarshalAs(UnmanagedType.BStr), In] string strRegCode);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern string ISnapShooter.GetPostData();
    /// <summary>
    /// This is the last explicit member. Every ISnapShooter method in this list has a public
    /// counterpart above with the same marshaling.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern void ISnapShooter.SetPostData([MarshalAs(UnmanagedType.BStr), In] string strPostData);
  }
}
