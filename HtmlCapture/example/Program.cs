using System;
using System.IO;
using HtmlCapture;

// Snaps an HTML string to an image, hearing the component's events through the project's own event
// provider and sink helper. With no COM here, the stand-in in stubs/SnapShooter is created where COM
// would create SnapShooterClass.
ISnapShooter shooter = HtmlCapture.StandIn.SnapShooterStandIn.Create();
var events = new _ISnapShooterEvents_EventProvider(shooter);
events.OnProgressChange += percent => Console.WriteLine($"OnProgressChange: {percent}");
events.OnComplete += result => Console.WriteLine($"OnComplete: {result}");

shooter.SetTimeOut(30000);
shooter.SetMinBrowserSize(800, 600);
shooter.SnapHtmlString("<html><body><h1>Exam 1</h1><p>Question 1: 2 + 2 = ?</p></body></html>");

string file = Path.Combine(args.Length > 0 ? args[0] : Path.GetTempPath(), "htmlcapture-example.bmp");
shooter.SaveImage(file);
shooter.GetImageSize(out int width, out int height);
Console.WriteLine($"Saved {file} ({new FileInfo(file).Length} bytes), image size {width} x {height}, timeout {shooter.GetTimeOut()} ms");
events.Dispose();
