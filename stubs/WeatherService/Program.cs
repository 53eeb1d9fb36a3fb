// Stand-in for the outside weather API (the forecast service Weather.GetWeather asks); not part of this project.
// Usage: WeatherService <forecasts file> [port]; listens on 127.0.0.1 (port 8088 if none given) until stopped.
// Answers GET /data/2.5/forecast?lat=..&lon=..&mode=xml&units=metric with the file's time slots for that location,
// as XML <weatherdata><forecast><time from=..>...</time></forecast></weatherdata>. File: one slot a line,
// lat;lon;from;symbol number;symbol var;wind direction code;wind speed mps;min °C;max °C;pressure hPa;humidity %
// (lines starting with # are comments).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

var file = args[0];
var listener = new HttpListener();
listener.Prefixes.Add($"http://127.0.0.1:{(args.Length > 1 ? args[1] : "8088")}/");
listener.Start();
Console.WriteLine($"Weather service stand-in on {listener.Prefixes.First()}, forecasts from {file}");
while (true)
{
    var context = listener.GetContext();
    var query = context.Request.QueryString;
    int status = 200;
    XElement answer;
    if (context.Request.Url.AbsolutePath != "/data/2.5/forecast" || query["mode"] != "xml" || query["units"] != "metric"
        || !double.TryParse(query["lat"], NumberStyles.Float, CultureInfo.InvariantCulture, out var lat)
        || !double.TryParse(query["lon"], NumberStyles.Float, CultureInfo.InvariantCulture, out var lon))
        (status, answer) = (400, Error(400, "only forecasts by lat and lon, mode=xml, units=metric are served"));
    else
    {
        var slots = File.ReadLines(file).Where(l => l.Trim().Length > 0 && !l.StartsWith('#')).Select(l => l.Split(';'))
            .Where(f => double.Parse(f[0], CultureInfo.InvariantCulture) == lat && double.Parse(f[1], CultureInfo.InvariantCulture) == lon)
            .Select(f => new XElement("time", new XAttribute("from", f[2]),
                new XElement("symbol", new XAttribute("number", f[3]), new XAttribute("var", f[4])),
                new XElement("windDirection", new XAttribute("code", f[5])),
                new XElement("windSpeed", new XAttribute("mps", f[6])),
                new XElement("temperature", new XAttribute("unit", "celsius"), new XAttribute("min", f[7]), new XAttribute("max", f[8])),
                new XElement("pressure", new XAttribute("unit", "hPa"), new XAttribute("value", f[9])),
                new XElement("humidity", new XAttribute("value", f[10]), new XAttribute("unit", "%")))).ToList();
        if (slots.Count == 0)
            (status, answer) = (404, Error(404, "city not found"));
        else
            answer = new XElement("weatherdata", new XElement("forecast", slots));
    }
    var body = Encoding.UTF8.GetBytes(answer.ToString());
    context.Response.StatusCode = status;
    context.Response.ContentType = "application/xml; charset=utf-8";
    context.Response.OutputStream.Write(body, 0, body.Length);
    context.Response.Close();
}

// The service's error reply: its code and message.
static XElement Error(int code, string message) => new XElement("ClientError", new XElement("cod", code), new XElement("message", message));
