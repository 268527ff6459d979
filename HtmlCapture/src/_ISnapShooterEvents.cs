using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace HtmlCapture
{
  /// <summary>
  /// The component's source (event) interface, a dispatch interface that the component calls on
  /// every advised sink. Its GUID is in none of the given files: the one below was made new for
  /// this declaration and does not come from the component's type library.
  /// </summary>
  [ComImport]
  [Guid("75DCFA16-088F-4D99-8E48-B0812D7D3D9A")]
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  [TypeLibType(TypeLibTypeFlags.FDispatchable)]
  public interface _ISnapShooterEvents
  {
    [DispId(1)]
    void OnComplete([In] HtmlCaptureResult result);

    [DispId(2)]
    void OnError([In] int a, [In, MarshalAs(UnmanagedType.BStr)] string b, [In, Out] ref bool c);

    [DispId(3)]
    void OnStatusTextChange([In, MarshalAs(UnmanagedType.BStr)] string text);

    [DispId(4)]
    void OnProgressChange([In] int progress);

    [DispId(5)]
    void OnDraw([In] int a, [In] int b, [In] int c);
  }

  public delegate void _ISnapShooterEvents_OnCompleteEventHandler(HtmlCaptureResult result);

  public delegate void _ISnapShooterEvents_OnErrorEventHandler(int a, string b, out bool c);

  public delegate void _ISnapShooterEvents_OnStatusTextChangeEventHandler(string text);

  public delegate void _ISnapShooterEvents_OnProgressChangeEventHandler(int progress);

  public delegate void _ISnapShooterEvents_OnDrawEventHandler(int a, int b, int c);

  /// <summary>
  /// The events of _ISnapShooterEvents as .NET events; _ISnapShooterEvents_EventProvider serves
  /// them.
  /// </summary>
  [ComEventInterface(typeof(_ISnapShooterEvents), typeof(_ISnapShooterEvents_EventProvider))]
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  public interface _ISnapShooterEvents_Event
  {
    event _ISnapShooterEvents_OnCompleteEventHandler OnComplete;
    event _ISnapShooterEvents_OnErrorEventHandler OnError;
    event _ISnapShooterEvents_OnStatusTextChangeEventHandler OnStatusTextChange;
    event _ISnapShooterEvents_OnProgressChangeEventHandler OnProgressChange;
    event _ISnapShooterEvents_OnDrawEventHandler OnDraw;
  }

  /// <summary>
  /// The coclass interface: what "new SnapShooter()" gives a COM client.
  /// </summary>
  [ComImport]
  [Guid("E4EDEAAA-9CA2-4449-849C-1561D9DFA99A")]
  [CoClass(typeof(SnapShooterClass))]
  public interface SnapShooter : ISnapShooter, _ISnapShooterEvents_Event
  {
  }

  /// <summary>
  /// Turns the component's COM events into delegate calls. Each handler added gets its own sink
  /// helper, advised to the component's connection point for _ISnapShooterEvents; removing the
  /// handler unadvises that helper.
  /// </summary>
  public sealed class _ISnapShooterEvents_EventProvider : _ISnapShooterEvents_Event, IDisposable
  {
    private readonly IConnectionPointContainer m_ConnectionPointContainer;
    private IConnectionPoint m_ConnectionPoint;
    private readonly List<_ISnapShooterEvents_SinkHelper> m_aEventSinkHelpers = new List<_ISnapShooterEvents_SinkHelper>();

    public _ISnapShooterEvents_EventProvider(object pointContainer)
    {
      m_ConnectionPointContainer = (IConnectionPointContainer) pointContainer;
    }

    private void Add(Action<_ISnapShooterEvents_SinkHelper> setDelegate)
    {
      lock (this)
      {
        if (m_ConnectionPoint == null)
        {
          Guid riid = typeof(_ISnapShooterEvents).GUID;
          m_ConnectionPointContainer.FindConnectionPoint(ref riid, out m_ConnectionPoint);
        }
        var helper = new _ISnapShooterEvents_SinkHelper();
        m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
        setDelegate(helper);
        m_aEventSinkHelpers.Add(helper);
      }
    }

    private void Remove(Delegate value, Func<_ISnapShooterEvents_SinkHelper, Delegate> held)
    {
      lock (this)
      {
        var helper = value == null ? null : m_aEventSinkHelpers.Find(h => held(h) == value);
        if (helper == null)
          return;
        m_aEventSinkHelpers.Remove(helper);
        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
      }
    }

    public event _ISnapShooterEvents_OnCompleteEventHandler OnComplete
    {
      add => Add(h => h.m_OnCompleteDelegate = value);
      remove => Remove(value, h => h.m_OnCompleteDelegate);
    }

    public event _ISnapShooterEvents_OnErrorEventHandler OnError
    {
      add => Add(h => h.m_OnErrorDelegate = value);
      remove => Remove(value, h => h.m_OnErrorDelegate);
    }

    public event _ISnapShooterEvents_OnStatusTextChangeEventHandler OnStatusTextChange
    {
      add => Add(h => h.m_OnStatusTextChangeDelegate = value);
      remove => Remove(value, h => h.m_OnStatusTextChangeDelegate);
    }

    public event _ISnapShooterEvents_OnProgressChangeEventHandler OnProgressChange
    {
      add => Add(h => h.m_OnProgressChangeDelegate = value);
      remove => Remove(value, h => h.m_OnProgressChangeDelegate);
    }

    public event _ISnapShooterEvents_OnDrawEventHandler OnDraw
    {
      add => Add(h => h.m_OnDrawDelegate = value);
      remove => Remove(value, h => h.m_OnDrawDelegate);
    }

    /// <summary>Unadvises every sink helper still connected.</summary>
    public void Dispose()
    {
      lock (this)
      {
        foreach (var helper in m_aEventSinkHelpers)
          m_ConnectionPoint.Unadvise(helper.m_dwCookie);
        m_aEventSinkHelpers.Clear();
      }
    }
  }
}
