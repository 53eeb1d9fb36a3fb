// Stand-in for the update server that DefaultVersionNumberService asks; not part of this project.
// Usage: UpdateServer <version> [port]; listens on 127.0.0.1 (port 8089 if none given) until stopped.
// Answers GET /VersionSimonViewer.php?n=<network> and GET /VersionSimonDevOps.php?n=<network> with the version
// given on the command line as plain text (e.g. 1.2.0.0); anything else gets 404.
using System;
using System.Linq;
using System.Net;
using System.Text;

var version = Version.Parse(args[0]).ToString();
var listener = new HttpListener();
listener.Prefixes.Add($"http://127.0.0.1:{(args.Length > 1 ? args[1] : "8089")}/");
listener.Start();
Console.WriteLine($"Update server stand-in on {listener.Prefixes.First()}, version {version}");
while (true)
{
    var context = listener.GetContext();
    var known = context.Request.Url!.AbsolutePath is "/VersionSimonViewer.php" or "/VersionSimonDevOps.php"
        && !string.IsNullOrEmpty(context.Request.QueryString["n"]);
    var body = Encoding.UTF8.GetBytes(known ? version : "Not Found");
    context.Response.StatusCode = known ? 200 : 404;
    context.Response.ContentType = "text/plain; charset=utf-8";
    context.Response.OutputStream.Write(body, 0, body.Length);
    context.Response.Close();
}
