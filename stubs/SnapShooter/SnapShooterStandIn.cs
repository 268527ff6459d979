// Plain stand-in for the native page-snapping COM component (SnapShooterClass), which needs Windows
// and COM. It renders nothing: it keeps the options given to its Set* calls and returns them from
// Get*, answers a snap by raising OnProgressChange and OnComplete(HCR_SUCCESS) on the advised sinks,
// and saves a blank placeholder image (BMP) of the browser size. SetRegInfo registers nothing, ever.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices.ComTypes;

namespace HtmlCapture.StandIn
{
  public class SnapShooterStandIn : DispatchProxy, IConnectionPointContainer
  {
    private readonly Dictionary<string, object[]> options = new Dictionary<string, object[]>();
    private readonly EventConnectionPoint events = new EventConnectionPoint();
    private int imageWidth, imageHeight;

    /// <summary>Creates the stand-in where COM would create SnapShooterClass.</summary>
    public static ISnapShooter Create() => DispatchProxy.Create<ISnapShooter, SnapShooterStandIn>();

    protected override object Invoke(MethodInfo targetMethod, object[] args)
    {
      string name = targetMethod.Name;
      switch (name)
      {
        case "SnapUrl":
        case "SnapHtmlString":
          events.Raise(sink => sink.OnProgressChange(100));
          var (width, height) = BrowserSize();
          imageWidth = width;
          imageHeight = height;
          events.Raise(sink => sink.OnComplete(HtmlCaptureResult.HCR_SUCCESS));
          return HtmlCaptureResult.HCR_SUCCESS;
        case "SaveImage":
          if (imageWidth == 0)
            return false;
          SaveBlankBitmap((string) args[0], imageWidth, imageHeight);
          return true;
        case "GetImageSize":
          args[0] = imageWidth;
          args[1] = imageHeight;
          return null;
        case "SetRegInfo":
          return null;
        case "SetCookies":
          options["Cookies"] = new[] { args[1] };
          return null;
        case "SetReserved":
          options["Reserved " + args[0]] = new[] { args[1] };
          return null;
        case "GetReserved":
          return options.TryGetValue("Reserved " + args[0], out object[] reserved) ? reserved[0] : null;
      }
      if (name.StartsWith("Set", StringComparison.Ordinal))
      {
        options[name.Substring(3)] = (object[]) args.Clone();
        return null;
      }
      if (name.StartsWith("Get", StringComparison.Ordinal))
      {
        options.TryGetValue(name.Substring(3), out object[] kept);
        var parameters = targetMethod.GetParameters();
        if (parameters.Length > 0 && parameters[0].IsOut)
        {
          for (int i = 0; i < args.Length; i++)
            args[i] = kept != null ? kept[i] : DefaultOf(parameters[i].ParameterType.GetElementType());
          return null;
        }
        return kept != null ? kept[0] : DefaultOf(targetMethod.ReturnType);
      }
      throw new NotSupportedException(name + " is not part of the stand-in.");
    }

    private (int, int) BrowserSize()
    {
      // The minimum browser size set by SetMinBrowserSize, else 1024 x 768.
      return options.TryGetValue("MinBrowserSize", out object[] size) ? ((int) size[0], (int) size[1]) : (1024, 768);
    }

    private static object DefaultOf(Type type) => type.IsValueType ? Activator.CreateInstance(type) : null;

    private static void SaveBlankBitmap(string fileName, int width, int height)
    {
      int rowSize = (width * 3 + 3) / 4 * 4;
      int pixelBytes = rowSize * height;
      using var writer = new BinaryWriter(File.Create(fileName));
      writer.Write((byte) 'B');
      writer.Write((byte) 'M');
      writer.Write(54 + pixelBytes);
      writer.Write(0);
      writer.Write(54);
      writer.Write(40);
      writer.Write(width);
      writer.Write(height);
      writer.Write((short) 1);
      writer.Write((short) 24);
      writer.Write(0);
      writer.Write(pixelBytes);
      writer.Write(2835);
      writer.Write(2835);
      writer.Write(0);
      writer.Write(0);
      var white = new byte[pixelBytes];
      Array.Fill(white, (byte) 0xFF);
      writer.Write(white);
    }

    public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
    {
      // An unknown interface gives an ArgumentException in this stub, unlike COM's
      // FindConnectionPoint, which fails with CONNECT_E_NOCONNECTION.
      if (riid != typeof(_ISnapShooterEvents).GUID)
        throw new ArgumentException("No connection point for " + riid);
      ppCP = events;
    }

    /// <summary>
    /// This stub throws NotSupportedException, where a COM connection point container enumerates
    /// its connection points.
    /// </summary>
    public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) => throw new NotSupportedException();

    /// <summary>The connection point for _ISnapShooterEvents: the sinks advised to it, by cookie.</summary>
    private sealed class EventConnectionPoint : IConnectionPoint
    {
      private readonly Dictionary<int, _ISnapShooterEvents> sinks = new Dictionary<int, _ISnapShooterEvents>();
      private int lastCookie;

      public void Advise(object pUnkSink, out int pdwCookie)
      {
        pdwCookie = ++lastCookie;
        sinks.Add(pdwCookie, (_ISnapShooterEvents) pUnkSink);
      }

      /// <summary>
      /// An unknown cookie is silently ignored in this stub, unlike COM's Unadvise, which fails
      /// with CONNECT_E_NOCONNECTION.
      /// </summary>
      public void Unadvise(int dwCookie) => sinks.Remove(dwCookie);

      public void Raise(Action<_ISnapShooterEvents> call)
      {
        foreach (var sink in new List<_ISnapShooterEvents>(sinks.Values))
          call(sink);
      }

      public void GetConnectionInterface(out Guid pIID) => pIID = typeof(_ISnapShooterEvents).GUID;

      /// <summary>
      /// This stub throws, where a COM connection point returns the container that owns it.
      /// </summary>
      public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) => throw new NotSupportedException();

      /// <summary>
      /// This stub throws, where a COM connection point enumerates its current connections.
      /// </summary>
      public void EnumConnections(out IEnumConnections ppEnum) => throw new NotSupportedException();
    }
  }
}
