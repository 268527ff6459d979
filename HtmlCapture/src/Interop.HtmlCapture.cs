#pragma warning disable CS1591

namespace HtmlCapture
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ISnapShooter2 Interface
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("B3C6341A-C921-4253-82BD-B6FF9CD90571")]
    public interface ISnapShooter2
    {
        /// <summary>
        /// No member carries PreserveSig, so each native method returns an HRESULT. A failing
        /// HRESULT is thrown as an exception, and a declared return value such as HtmlCaptureResult
        /// is the native out/retval parameter.
        /// </summary>
        [DispId(1)]
        HtmlCaptureResult SnapUrl([In, MarshalAs(UnmanagedType.BStr)] string strUrl);

        [DispId(2)]
        HtmlCaptureResult SnapHtmlString([In, MarshalAs(UnmanagedType.BStr)] string strHtml);

        /// <summary>
        /// ReSnap takes no URL or HTML, so whatever it captures comes from state the native object
        /// already holds from an earlier snap on the same instance.
        /// </summary>
        [DispId(3)]
        HtmlCaptureResult ReSnap();

        /// <summary>
        /// DispId 73 sits between 3 and 4 because its declared position, not its number, fixes its
        /// vtable slot. The IDispatch marshalling means the argument must be a COM object that
        /// exposes IDispatch.
        /// </summary>
        [DispId(73)]
        HtmlCaptureResult SnapWebBrowser([In, MarshalAs(UnmanagedType.IDispatch)] object pWebBrowser);

        [DispId(4)]
        void Stop();

        /// <summary>
        /// On a COM interface a bool marshals as VARIANT_BOOL by default, so the native side sees
        /// -1 for true and 0 for false.
        /// </summary>
        [DispId(5)]
        bool SaveImage([In, MarshalAs(UnmanagedType.BStr)] string strFileName);

        /// <summary>
        /// With Struct on an object return, the native method returns a VARIANT. The runtime
        /// converts it to the managed type its contents map to, for example an array for a
        /// SAFEARRAY, so callers must cast the result.
        /// </summary>
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetImageBytes([In, MarshalAs(UnmanagedType.BStr)] string strFormat);

        [DispId(7)]
        int GetBmpHandle();

        [DispId(8)]
        int GetEmfHandle();

        /// <summary>
        /// Each out int maps to its own pointer argument in the native signature. The runtime
        /// copies the written values back when the call returns.
        /// </summary>
        [DispId(9)]
        void GetImageSize(out int pWidth, out int pHeight);

        [DispId(74)]
        bool SaveMultiPageTiff([In, MarshalAs(UnmanagedType.BStr)] string strFileName, [In] int nPageHeight);

        [DispId(10)]
        int GetTimeOut();

        [DispId(11)]
        void SetTimeOut([In] int nTimeOut);

        [DispId(12)]
        int GetDelayTime();

        [DispId(13)]
        void SetDelayTime([In] int nDelayTime);

        [DispId(14)]
        float GetZoomRatio();

        [DispId(15)]
        void SetZoomRatio([In] float fZoomRatio);

        [DispId(16)]
        bool GetActiveXEnabled();

        [DispId(17)]
        void SetActiveXEnabled([In] bool bEnabled);

        [DispId(18)]
        bool GetImageEnabled();

        [DispId(19)]
        void SetImageEnabled([In] bool bEnabled);

        [DispId(20)]
        bool GetJavaEnabled();

        [DispId(21)]
        void SetJavaEnabled([In] bool bEnabled);

        [DispId(22)]
        bool GetScriptEnabled();

        [DispId(23)]
        void SetScriptEnabled([In] bool bEnabled);

        [DispId(24)]
        bool GetVideoEnabled();

        [DispId(25)]
        void SetVideoEnabled([In] bool bEnabled);

        [DispId(26)]
        void GetMinBrowserSize(out int pWidth, out int pHeight);

        [DispId(27)]
        void SetMinBrowserSize([In] int nWidth, [In] int nHeight);

        [DispId(28)]
        void GetClipRect(out int pLeft, out int pTop, out int pWidth, out int pHeight);

        [DispId(29)]
        void SetClipRect([In] int nLeft, [In] int nTop, [In] int nWidth, [In] int nHeight);

        [DispId(30)]
        void GetThumbSize(out int pWidth, out int pHeight, out bool pKeepRatio);

        [DispId(31)]
        void SetThumbSize([In] int nWidth, [In] int nHeight, [In] bool bKeepRatio);

        [DispId(32)]
        int GetBpp();

        [DispId(33)]
        void SetBpp([In] int nBpp);

        [DispId(34)]
        void GetDPI(out int pDpiX, out int pDpiY);

        [DispId(35)]
        void SetDPI([In] int nDpiX, [In] int nDpiY);

        /// <summary>
        /// The byte type alone limits the quality value to the range 0 to 255.
        /// </summary>
        [DispId(36)]
        byte GetJpegQuality();

        [DispId(37)]
        void SetJpegQuality([In] byte nQuality);

        /// <summary>
        /// Enum arguments and returns cross the boundary as their underlying integers. The managed
        /// enum values must therefore match the native numbering, or the native side reads a
        /// different setting.
        /// </summary>
        [DispId(38)]
        HtmlCaptureTiffEncoder GetTiffEncoder();

        [DispId(39)]
        void SetTiffEncoder([In] HtmlCaptureTiffEncoder nEncoder);

        [DispId(40)]
        HtmlCaptureGifEncoder GetGifEncoder();

        [DispId(41)]
        void SetGifEncoder([In] HtmlCaptureGifEncoder nEncoder);

        [DispId(44)]
        HtmlCaptureDitherMethod GetDitherMethod();

        [DispId(45)]
        void SetDitherMethod([In] HtmlCaptureDitherMethod nMethod);

        [DispId(46)]
        int GetThreshold();

        [DispId(47)]
        void SetThreshold([In] int nThreshold);

        [DispId(48)]
        bool GetErrorDiffusion();

        [DispId(49)]
        void SetErrorDiffusion([In] bool bErrorDiff);

        [DispId(50)]
        bool GetOptimalPalette();

        [DispId(51)]
        void SetOptimalPalette([In] bool bOptimalPal);

        [DispId(52)]
        bool GetGrayScale();

        [DispId(53)]
        void SetGrayScale([In] bool bGrayScale);

        [DispId(54)]
        bool GetBlackAndWhite();

        [DispId(55)]
        void SetBlackAndWhite([In] bool bBAndW);

        [DispId(56)]
        HtmlCaptureInterpolationMode GetInterpolationMode();

        [DispId(57)]
        void SetInterpolationMode([In] HtmlCaptureInterpolationMode nMode);

        [DispId(58)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDocumentTitle();

        [DispId(59)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDocumentSource();

        /// <summary>
        /// Like GetImageBytes, this returns a VARIANT whose managed type depends on what the native
        /// side puts in it.
        /// </summary>
        [DispId(60)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetDocumentLinks();

        [DispId(61)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetDocumentFrames();

        [DispId(62)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDocumentText();

        /// <summary>
        /// The IDispatch return arrives as a runtime-callable wrapper. Callers use it through
        /// dynamic or cast it to a matching COM interface.
        /// </summary>
        [DispId(63)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetHtmlDocument();

        [DispId(64)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetStartupScript();

        [DispId(65)]
        void SetStartupScript([In, MarshalAs(UnmanagedType.BStr)] string strScript);

        [DispId(66)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCookies();

        /// <summary>
        /// The cookie string is tied to the URL passed with it, unlike GetCookies, which takes no
        /// URL.
        /// </summary>
        [DispId(67)]
        void SetCookies([MarshalAs(UnmanagedType.BStr)] string strUrl, [In, MarshalAs(UnmanagedType.BStr)] string strCookies);

        [DispId(68)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx);

        [DispId(69)]
        void SetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx, [In, MarshalAs(UnmanagedType.BStr)] string newVal);

        [DispId(70)]
        void SetRegInfo([In, MarshalAs(UnmanagedType.BStr)] string strUserName, [In, MarshalAs(UnmanagedType.BStr)] string strRegCode);

        [DispId(71)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPostData();

        [DispId(72)]
        void SetPostData([In, MarshalAs(UnmanagedType.BStr)] string strPostData);

        /// <summary>
        /// The CLR binds the methods of this imported interface by their order in the vtable, not
        /// by DispId. The vtable holds the members inherited from ISnapShooter first, in its order,
        /// so 101–128 follow them here. Reordering, inserting or removing a member calls the wrong
        /// native slot.
        /// </summary>
        [DispId(101)]
        void SetRenderingEngine([In, MarshalAs(UnmanagedType.BStr)] string strEngine);

        [DispId(102)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetRenderingEngine();

        [DispId(103)]
        void SetReferer([In, MarshalAs(UnmanagedType.BStr)] string strReferer);

        [DispId(104)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetReferer();

        [DispId(105)]
        void SetUserAgent([In, MarshalAs(UnmanagedType.BStr)] string strUserAgent);

        [DispId(106)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetUserAgent();

        [DispId(107)]
        void SetCustomHeaders([In, MarshalAs(UnmanagedType.BStr)] string strHeaders);

        [DispId(108)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCustomHeaders();

        [DispId(109)]
        void SetAccessCredential([In, MarshalAs(UnmanagedType.BStr)] string strUserName, [In, MarshalAs(UnmanagedType.BStr)] string strPassword);

        /// <summary>
        /// For each out BSTR the runtime turns the native string into a managed string and frees
        /// the native copy, so callers hold no native memory afterwards.
        /// </summary>
        [DispId(110)]
        void GetAccessCredential([MarshalAs(UnmanagedType.BStr)] out string strUserName, [MarshalAs(UnmanagedType.BStr)] out string strPassword);

        [DispId(111)]
        void SetProxy([In, MarshalAs(UnmanagedType.BStr)] string strHost, [In] int nPort, [In, MarshalAs(UnmanagedType.BStr)] string strUserName, [In, MarshalAs(UnmanagedType.BStr)] string strPassword);

        /// <summary>
        /// GetProxy returns the host, port and both credentials together, in the same order
        /// SetProxy takes them.
        /// </summary>
        [DispId(112)]
        void GetProxy([MarshalAs(UnmanagedType.BStr)] out string strHost, out int nPort, [MarshalAs(UnmanagedType.BStr)] out string strUserName, [MarshalAs(UnmanagedType.BStr)] out string strPassword);

        [DispId(113)]
        void SetMargins([In] int nLeft, [In] int nTop, [In] int nRight, [In] int nBottom);

        [DispId(114)]
        void GetMargins(out int nLeft, out int nTop, out int nRight, out int nBottom);

        [DispId(115)]
        void SetMarginColor([In] byte nRed, [In] byte nGreen, [In] byte nBlue);

        /// <summary>
        /// Each colour channel is a separate out byte from 0 to 255, matching the three bytes
        /// SetMarginColor takes.
        /// </summary>
        [DispId(116)]
        void GetMarginColor(out byte nRed, out byte nGreen, out byte nBlue);

        /// <summary>
        /// AddImageToPDF and ClosePDF take no file argument, so they can only act on the document
        /// opened by an earlier CreatePDF on the same instance.
        /// </summary>
        [DispId(117)]
        void CreatePDF([In, MarshalAs(UnmanagedType.BStr)] string strFileName);

        [DispId(118)]
        void AddImageToPDF();

        [DispId(119)]
        void ClosePDF();

        [DispId(120)]
        void CreateTiff([In, MarshalAs(UnmanagedType.BStr)] string strFileName);

        /// <summary>
        /// CreateTiff, AddImageToTiff and CloseTiff follow the same pattern as the PDF trio. The
        /// flag passed with each added image marks whether that page ends the file.
        /// </summary>
        [DispId(121)]
        void AddImageToTiff([In] bool bLastPage);

        [DispId(122)]
        void CloseTiff();

        [DispId(123)]
        void ClearCustomCookies();

        [DispId(124)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string SaveOptions();

        [DispId(125)]
        void RestoreOptions([In, MarshalAs(UnmanagedType.BStr)] string strOptions);

        [DispId(126)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetAttributeValue([In, MarshalAs(UnmanagedType.BStr)] string strName);

        /// <summary>
        /// SetThumbSize2 takes the same width and height as SetThumbSize but replaces the
        /// keep-ratio bool with a fit-mode enum, so it can express more than two fitting choices.
        /// </summary>
        [DispId(127)]
        void SetThumbSize2([In] int nWidth, [In] int nHeight, [In] HtmlCaptureThumbFitMode nFitMode);

        [DispId(128)]
        void GetThumbSize2(out int pWidth, out int pHeight, out HtmlCaptureThumbFitMode pFitMode);
    }
}
