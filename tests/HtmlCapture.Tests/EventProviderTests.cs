/*
 * Tests that _ISnapShooterEvents_EventProvider, built over a fake connection point container,
 * advises one sink per added delegate and passes the component's sink calls on to those delegates.
 * The nested Component records the interface id it was asked for and stores sinks by cookie, and
 * the tests then call each stored sink directly, as the component would. Removing a handler must
 * unadvise its own sink, which the fake checks by asserting that the cookie existed. The last test
 * checks that ISnapShooter2 lists ISnapShooter's methods first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using HtmlCapture;
using Xunit;

// The event path of the component: _ISnapShooterEvents_EventProvider advises a sink helper to the
// component's connection point, and the component's calls on that sink reach the delegates.
public class EventProviderTests
{
  /// <summary>The component's side of the connection: keeps the advised sinks by cookie.</summary>
  private sealed class Component : IConnectionPointContainer, IConnectionPoint
  {
    /// <summary>
    /// Keyed by cookie, so Unadvise can find the sink and fail the test when the cookie is unknown.
    /// </summary>
    public readonly Dictionary<int, _ISnapShooterEvents> Sinks = new Dictionary<int, _ISnapShooterEvents>();
    public Guid AskedFor;

    public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
    {
      AskedFor = riid;
      // Returns itself for any riid, so the requested id is checked separately through AskedFor.
      ppCP = this;
    }

    public void Advise(object pUnkSink, out int pdwCookie)
    {
      // The first Advise gets cookie 7 and the second gets 8, so no cookie is ever 0.
      pdwCookie = Sinks.Count + 7;
      Sinks.Add(pdwCookie, (_ISnapShooterEvents) pUnkSink);
    }

    public void Unadvise(int dwCookie) => Assert.True(Sinks.Remove(dwCookie));

    /// <summary>
    /// Members the provider should not need throw, so any use of them fails the test.
    /// </summary>
    public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) => throw new NotSupportedException();
    public void GetConnectionInterface(out Guid pIID) => throw new NotSupportedException();
    public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) => throw new NotSupportedException();
    public void EnumConnections(out IEnumConnections ppEnum) => throw new NotSupportedException();
  }

  [Fact]
  public void EachEventReachesItsDelegate()
  {
    var component = new Component();
    var provider = new _ISnapShooterEvents_EventProvider(component);
    var heard = new List<string>();
    provider.OnComplete += r => heard.Add("complete " + r);
    provider.OnError += (int code, string text, out bool cancel) => { heard.Add($"error {code} {text}"); cancel = true; };
    provider.OnStatusTextChange += t => heard.Add("status " + t);
    provider.OnProgressChange += p => heard.Add("progress " + p);
    provider.OnDraw += (a, b, c) => heard.Add($"draw {a} {b} {c}");

    Assert.Equal(typeof(_ISnapShooterEvents).GUID, component.AskedFor);
    Assert.Equal(5, component.Sinks.Count);
    bool cancel = false;
    // Each of the five sinks receives all five calls, which makes 25 calls, yet heard gets exactly
    // five entries, so each sink reacts only to its own event.
    foreach (var sink in component.Sinks.Values)
    {
      sink.OnComplete(HtmlCaptureResult.HCR_TIMEOUT);
      sink.OnError(404, "not found", ref cancel);
      sink.OnStatusTextChange("loading");
      sink.OnProgressChange(40);
      sink.OnDraw(1, 2, 3);
    }

    Assert.Equal(new[] { "complete HCR_TIMEOUT", "error 404 not found", "status loading", "progress 40", "draw 1 2 3" }, heard);
    // The OnError delegate set cancel through the ref parameter.
    Assert.True(cancel);
  }

  [Fact]
  public void AnEventWithNoDelegateDoesNothing()
  {
    var component = new Component();
    var provider = new _ISnapShooterEvents_EventProvider(component);
    int completed = 0;
    provider.OnComplete += r => completed++;

    var sink = Assert.Single(component.Sinks.Values);
    bool cancel = true;
    // With no OnError delegate, the call must neither throw nor change cancel from true.
    sink.OnError(1, "no handler", ref cancel);
    sink.OnDraw(1, 2, 3);

    Assert.True(cancel);
    Assert.Equal(0, completed);
  }

  [Fact]
  public void RemoveUnadvisesOnlyThatHandler()
  {
    var component = new Component();
    var provider = new _ISnapShooterEvents_EventProvider(component);
    int first = 0, second = 0;
    _ISnapShooterEvents_OnProgressChangeEventHandler handler = p => first++;
    provider.OnProgressChange += handler;
    provider.OnProgressChange += p => second++;

    int completed = 0;
    provider.OnComplete += r => completed++;

    // This must unadvise only the sink behind this handler, and Unadvise asserts that the cookie
    // is known.
    provider.OnProgressChange -= handler;
    // Removing null, or a handler never added, changes nothing.
    provider.OnError -= null;
    provider.OnProgressChange -= null;
    // A new lambda is a different delegate, so nothing matches and the OnComplete sink stays
    // advised.
    provider.OnComplete -= r => completed++;
    foreach (var sink in component.Sinks.Values)
    {
      sink.OnProgressChange(100);
      sink.OnComplete(HtmlCaptureResult.HCR_SUCCESS);
    }

    // Three delegates were added and one was removed, which leaves 2 sinks.
    Assert.Equal(2, component.Sinks.Count);
    Assert.Equal(0, first);
    Assert.Equal(1, second);
    Assert.Equal(1, completed);
  }

  [Fact]
  public void ISnapShooter2KeepsTheInheritedSlotsFirst()
  {
    // An early-bound call goes by vtable slot, and the slots follow the declaration order.
    string[] Names(Type t) => t.GetMethods().OrderBy(m => m.MetadataToken).Select(m => m.Name).ToArray();
    // GetMethods on an interface returns only its own members, so ISnapShooter2 must redeclare the
    // inherited methods, in the same order, ahead of its new ones.
    var inherited = Names(typeof(ISnapShooter));
    Assert.Equal(inherited, Names(typeof(ISnapShooter2)).Take(inherited.Length));
  }
}
