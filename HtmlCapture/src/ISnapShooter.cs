/*
 * Declares a dual COM interface so that .NET code can drive an unmanaged object that implements it
 * through the runtime's COM interop layer. Calls go through the runtime-generated wrapper, which
 * converts each argument and return value to COM types. Four capture entry points and Stop return
 * or act on a capture result. Other members export the image, read document data, or come as
 * Get/Set pairs that each read and write one setting on the native object. The managed side keeps
 * no state and checks no values.
 */
namespace HtmlCapture
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport means the runtime supplies no body for these members and forwards each call to the
    /// COM object. The Guid must equal the interface ID the native object answers to in
    /// QueryInterface. FDual exposes both a vtable and IDispatch, and early-bound calls use vtable
    /// slots in declaration order. Reordering, inserting or removing members therefore shifts the
    /// slots and sends calls to the wrong native methods.
    /// </summary>
    [ComImport, Guid("E4EDEAAA-9CA2-4449-849C-1561D9DFA99A"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual)]
    public interface ISnapShooter
    {
        /// <summary>
        /// DispId sets the number that late-bound IDispatch callers use, separate from the vtable
        /// slot. The BStr marshaling copies the .NET string into a COM BSTR for the call. No member
        /// has PreserveSig, so a failing HRESULT surfaces as a .NET exception instead of a returned
        /// code.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        HtmlCaptureResult SnapUrl([In, MarshalAs(UnmanagedType.BStr)] string strUrl);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        HtmlCaptureResult SnapHtmlString([In, MarshalAs(UnmanagedType.BStr)] string strHtml);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        HtmlCaptureResult ReSnap();
        /// <summary>
        /// The argument is passed as an IDispatch pointer, so the object given must support
        /// IDispatch. Its DispId 73 sits out of numeric order, which affects only late binding,
        /// while the vtable slot still follows this position.
        /// </summary>
        [DispId(73), MethodImpl(MethodImplOptions.InternalCall)]
        HtmlCaptureResult SnapWebBrowser([In, MarshalAs(UnmanagedType.IDispatch)] object pWebBrowser);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void Stop();
        /// <summary>
        /// In COM interop a bool return is marshaled as a VARIANT_BOOL by default, not as a 4-byte
        /// Win32 BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        bool SaveImage([In, MarshalAs(UnmanagedType.BStr)] string strFileName);
        /// <summary>
        /// The Struct marshaling returns a VARIANT, which the runtime converts into a boxed .NET
        /// object. Callers must cast it to whatever type the native object placed in the VARIANT.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetImageBytes([In, MarshalAs(UnmanagedType.BStr)] string strFormat);
        /// <summary>
        /// The handle arrives as a plain 32-bit int. The native object decides what it refers to
        /// and who releases it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        int GetBmpHandle();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        int GetEmfHandle();
        /// <summary>
        /// Both values are out parameters filled by the callee. The method returns nothing because
        /// the HRESULT is consumed by the interop layer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void GetImageSize(out int pWidth, out int pHeight);
        [DispId(74), MethodImpl(MethodImplOptions.InternalCall)]
        bool SaveMultiPageTiff([In, MarshalAs(UnmanagedType.BStr)] string strFileName, [In] int nPageHeight);
        /// <summary>
        /// Each Get/Set pair passes its value straight through with no range check on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        int GetTimeOut();
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetTimeOut([In] int nTimeOut);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        int GetDelayTime();
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDelayTime([In] int nDelayTime);
        /// <summary>
        /// The zoom value crosses as a 4-byte float.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        float GetZoomRatio();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        void SetZoomRatio([In] float fZoomRatio);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(16)]
        bool GetActiveXEnabled();
        [DispId(17), MethodImpl(MethodImplOptions.InternalCall)]
        void SetActiveXEnabled([In] bool bEnabled);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(18)]
        bool GetImageEnabled();
        [DispId(19), MethodImpl(MethodImplOptions.InternalCall)]
        void SetImageEnabled([In] bool bEnabled);
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        bool GetJavaEnabled();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(21)]
        void SetJavaEnabled([In] bool bEnabled);
        [DispId(22), MethodImpl(MethodImplOptions.InternalCall)]
        bool GetScriptEnabled();
        [DispId(23), MethodImpl(MethodImplOptions.InternalCall)]
        void SetScriptEnabled([In] bool bEnabled);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(24)]
        bool GetVideoEnabled();
        [DispId(25), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVideoEnabled([In] bool bEnabled);
        [DispId(26), MethodImpl(MethodImplOptions.InternalCall)]
        void GetMinBrowserSize(out int pWidth, out int pHeight);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(27)]
        void SetMinBrowserSize([In] int nWidth, [In] int nHeight);
        [DispId(28), MethodImpl(MethodImplOptions.InternalCall)]
        void GetClipRect(out int pLeft, out int pTop, out int pWidth, out int pHeight);
        [DispId(29), MethodImpl(MethodImplOptions.InternalCall)]
        void SetClipRect([In] int nLeft, [In] int nTop, [In] int nWidth, [In] int nHeight);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        void GetThumbSize(out int pWidth, out int pHeight, out bool pKeepRatio);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(31)]
        void SetThumbSize([In] int nWidth, [In] int nHeight, [In] bool bKeepRatio);
        [DispId(32), MethodImpl(MethodImplOptions.InternalCall)]
        int GetBpp();
        [DispId(33), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBpp([In] int nBpp);
        [DispId(34), MethodImpl(MethodImplOptions.InternalCall)]
        void GetDPI(out int pDpiX, out int pDpiY);
        [DispId(35), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDPI([In] int nDpiX, [In] int nDpiY);
        /// <summary>
        /// The quality crosses as a single unsigned byte, so on this side it can only be 0 to 255.
        /// Any narrower range is up to the native object.
        /// </summary>
        [DispId(36), MethodImpl(MethodImplOptions.InternalCall)]
        byte GetJpegQuality();
        [DispId(37), MethodImpl(MethodImplOptions.InternalCall)]
        void SetJpegQuality([In] byte nQuality);
        /// <summary>
        /// Enum types such as this one cross as their underlying integer, so their numeric values
        /// must match the native definitions.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(38)]
        HtmlCaptureTiffEncoder GetTiffEncoder();
        [DispId(39), MethodImpl(MethodImplOptions.InternalCall)]
        void SetTiffEncoder([In] HtmlCaptureTiffEncoder nEncoder);
        [DispId(40), MethodImpl(MethodImplOptions.InternalCall)]
        HtmlCaptureGifEncoder GetGifEncoder();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(41)]
        void SetGifEncoder([In] HtmlCaptureGifEncoder nEncoder);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(44)]
        HtmlCaptureDitherMethod GetDitherMethod();
        [DispId(45), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDitherMethod([In] HtmlCaptureDitherMethod nMethod);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(46)]
        int GetThreshold();
        [DispId(47), MethodImpl(MethodImplOptions.InternalCall)]
        void SetThreshold([In] int nThreshold);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(48)]
        bool GetErrorDiffusion();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(49)]
        void SetErrorDiffusion([In] bool bErrorDiff);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(50)]
        bool GetOptimalPalette();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(51)]
        void SetOptimalPalette([In] bool bOptimalPal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(52)]
        bool GetGrayScale();
        [DispId(53), MethodImpl(MethodImplOptions.InternalCall)]
        void SetGrayScale([In] bool bGrayScale);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(54)]
        bool GetBlackAndWhite();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(55)]
        void SetBlackAndWhite([In] bool bBAndW);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(56)]
        HtmlCaptureInterpolationMode GetInterpolationMode();
        [DispId(57), MethodImpl(MethodImplOptions.InternalCall)]
        void SetInterpolationMode([In] HtmlCaptureInterpolationMode nMode);
        /// <summary>
        /// The runtime copies the returned BSTR into a .NET string and frees the native buffer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(58)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDocumentTitle();
        [DispId(59), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDocumentSource();
        /// <summary>
        /// Like GetImageBytes, this returns a VARIANT unpacked into an object whose type the caller
        /// must check.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(60), MethodImpl(MethodImplOptions.InternalCall)]
        object GetDocumentLinks();
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(61)]
        object GetDocumentFrames();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(62)]
        string GetDocumentText();
        /// <summary>
        /// The returned IDispatch pointer is wrapped in a runtime callable wrapper, and casting it
        /// to another COM interface performs a QueryInterface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(63)]
        object GetHtmlDocument();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(64)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetStartupScript();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(65)]
        void SetStartupScript([In, MarshalAs(UnmanagedType.BStr)] string strScript);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(66)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCookies();
        /// <summary>
        /// The first string has no explicit [In], but by-value strings are marshaled in only by
        /// default, so both arguments behave alike.
        /// </summary>
        [DispId(67), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCookies([MarshalAs(UnmanagedType.BStr)] string strUrl, [In, MarshalAs(UnmanagedType.BStr)] string strCookies);
        /// <summary>
        /// The key is passed as a BSTR and the result comes back as a .NET string. This side gives
        /// no meaning to either.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(68)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx);
        [DispId(69), MethodImpl(MethodImplOptions.InternalCall)]
        void SetReserved([MarshalAs(UnmanagedType.BStr)] string strIdx, [In, MarshalAs(UnmanagedType.BStr)] string newVal);
        /// <summary>
        /// Both strings are copied to BSTRs and handed to the native object with no check here.
        /// </summary>
        [DispId(70), MethodImpl(MethodImplOptions.InternalCall)]
        void SetRegInfo([In, MarshalAs(UnmanagedType.BStr)] string strUserName, [In, MarshalAs(UnmanagedType.BStr)] string strRegCode);
        [DispId(71), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPostData();
        /// <summary>
        /// The string is copied into a BSTR, and GetPostData returns whatever the native object
        /// holds for it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(72)]
        void SetPostData([In, MarshalAs(UnmanagedType.BStr)] string strPostData);
    }
}
