/*
 * Implements the _ISnapShooterEvents interface by forwarding each event to the matching public
 * delegate field, and an event whose delegate is null is dropped. The attributes hide the class
 * from type libraries and suppress a generated class interface.
 */
using System.Runtime.InteropServices;

namespace HtmlCapture
{
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class _ISnapShooterEvents_SinkHelper : _ISnapShooterEvents
  {
    public _ISnapShooterEvents_OnCompleteEventHandler m_OnCompleteDelegate;
    public _ISnapShooterEvents_OnErrorEventHandler m_OnErrorDelegate;
    public _ISnapShooterEvents_OnStatusTextChangeEventHandler m_OnStatusTextChangeDelegate;
    public _ISnapShooterEvents_OnProgressChangeEventHandler m_OnProgressChangeDelegate;
    public _ISnapShooterEvents_OnDrawEventHandler m_OnDrawDelegate;
    public int m_dwCookie;

    public void OnComplete(HtmlCaptureResult result)
    {
      if (m_OnCompleteDelegate != null)
      {
        m_OnCompleteDelegate(result);
      }
    }

    public void OnError(int a, string b, ref bool c)
    {
      if (m_OnErrorDelegate != null)
      {
        // c is passed to the delegate as out, so a set delegate always overwrites it; with none
        // set, c keeps the caller's value.
        m_OnErrorDelegate(a, b, out c);
      }
    }

    public void OnStatusTextChange(string text)
    {
      if (m_OnStatusTextChangeDelegate != null)
      {
        m_OnStatusTextChangeDelegate(text);
      }
    }

    public void OnProgressChange(int progress)
    {
      if (m_OnProgressChangeDelegate != null)
      {
        m_OnProgressChangeDelegate(progress);
      }
    }

    public void OnDraw(int a, int b, int c)
    {
      if (m_OnDrawDelegate != null)
      {
        m_OnDrawDelegate(a, b, c);
      }
    }

    /// <summary>
    /// Internal, so only this assembly can create a sink; every field starts at zero or null.
    /// </summary>
    internal _ISnapShooterEvents_SinkHelper()
    {
      m_dwCookie = 0;
      m_OnCompleteDelegate = null;
      m_OnErrorDelegate = null;
      m_OnStatusTextChangeDelegate = null;
      m_OnProgressChangeDelegate = null;
      m_OnDrawDelegate = null;
    }
  }
}
