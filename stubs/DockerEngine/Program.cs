// Stand-in for the Docker engine (the Engine API DockerService reaches through Docker.DotNet); not part of this project.
// Usage: DockerEngine <unix socket path>; listens there until stopped, keeps images and containers in memory and
// writes each request line to stdout. Answers only what DockerService asks: GET /_ping, GET /images/json,
// GET /containers/json, POST /images/create (a pull: there is no registry here, so it only records the image),
// POST /containers/create, POST /containers/{id}/start|stop|attach|exec, DELETE /containers/{id}, and
// POST /exec/{id}/start, which runs the exec's command on this machine with the container's environment and sends
// its output in the engine's multiplexed format (header: stream 1 stdout / 2 stderr, 3 zero bytes, big-endian length).
// Containers run no process of their own: an attached stream carries nothing and ends when the container stops.
using System;
using System.Buffers.Binary;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Threading.Tasks;
using System.Web;

var path = args[0];
File.Delete(path);
var listener = new Socket(AddressFamily.Unix, SocketType.Stream, ProtocolType.Unspecified);
listener.Bind(new UnixDomainSocketEndPoint(path));
listener.Listen();
Console.WriteLine($"Docker engine stand-in on unix://{path}");
var images = new List<Image>();
var containers = new Dictionary<string, Container>();
var execs = new Dictionary<string, (Container Container, string[] Cmd)>();
while (true)
{
    var socket = await listener.AcceptAsync();
    _ = Task.Run(() => Serve(new NetworkStream(socket, true)));
}

void Serve(NetworkStream stream)
{
    try
    {
        while (ReadLine(stream) is { Length: > 0 } requestLine)
        {
            var headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            for (var line = ReadLine(stream); !string.IsNullOrEmpty(line); line = ReadLine(stream))
                headers[line[..line.IndexOf(':')]] = line[(line.IndexOf(':') + 1)..].Trim();
            var body = new byte[headers.TryGetValue("Content-Length", out var length) ? int.Parse(length) : 0];
            stream.ReadExactly(body);
            Console.WriteLine(requestLine);
            var target = new Uri("http://engine" + requestLine.Split(' ')[1]);
            var query = HttpUtility.ParseQueryString(target.Query);
            var json = body.Length > 0 ? JsonNode.Parse(body) : null;
            lock (containers)
            {
                if (!Answer(stream, requestLine.Split(' ')[0], target.AbsolutePath.Trim('/').Split('/'), query, json))
                    return;
            }
        }
        stream.Dispose();
    }
    catch (IOException) { stream.Dispose(); }
}

// Writes the answer; false when the connection was taken over by a raw stream (attach, exec start).
bool Answer(Stream stream, string method, string[] path, System.Collections.Specialized.NameValueCollection query, JsonNode? body)
{
    Container? container = path.Length > 1 && path[0] == "containers" ? containers.GetValueOrDefault(path[1]) : null;
    switch (method, path)
    {
        case ("GET" or "HEAD", ["_ping"]):
            return Send(stream, 200, "OK");
        case ("GET", ["images", "json"]):
            // Size is always 0 and ParentId empty here, unlike the real engine, which reports each
            // image's actual size and parent.
            return Send(stream, 200, images.Select(i => new { i.Id, RepoTags = new[] { $"{i.Repo}:{i.Tag}" }, RepoDigests = new[] { $"{i.Repo}@{i.Id}" },
                Created = i.Created.ToUnixTimeSeconds(), Labels = (Dictionary<string, string>?)null, ParentId = "", Size = 0, Containers = -1 }));
        case ("POST", ["images", "create"]):
            var tag = query["tag"] ?? "latest";
            // The image ID is a SHA-256 of the 'repo:tag' text, unlike the real engine, where it
            // is the digest of the image's config, so pulling the same name twice keeps one entry.
            var image = new Image(query["fromImage"]!, tag, "sha256:" + Hex($"{query["fromImage"]}:{tag}"));
            if (!images.Any(i => i.Id == image.Id))
                images.Add(image);
            return Send(stream, 200, $"{{\"status\":\"Pulling from {image.Repo}\",\"id\":\"{image.Tag}\"}}\n{{\"status\":\"Digest: {image.Id}\"}}\n");
        case ("GET", ["containers", "json"]):
            // Status here is a fixed word per state and Labels is always empty, unlike the real
            // engine, which adds the exit code and elapsed time (such as 'Up 2 hours') and returns
            // the labels given at create.
            return Send(stream, 200, containers.Values.Where(c => query["all"] is "1" or "true" || c.State == "running").Take(int.Parse(query["limit"] ?? "-1") is var n and >= 0 ? n : int.MaxValue)
                .Select(c => new { c.Id, Names = new[] { "/" + c.Name }, Image = c.Image.Repo, ImageID = c.Image.Id, Created = c.Created.ToUnixTimeSeconds(), c.State,
                    Status = c.State switch { "running" => "Up", "exited" => "Exited (0)", _ => "Created" }, Labels = new Dictionary<string, string>() }));
        case ("POST", ["containers", "create"]):
            var name = (string)body!["Image"]!;
            var found = images.FirstOrDefault(i => $"{i.Repo}:{i.Tag}" == name || $"{i.Repo}:{i.Tag}" == name + ":latest");
            if (found is null)
                return Send(stream, 404, new { message = $"No such image: {name}" });
            var containerID = Hex(Guid.NewGuid().ToString());
            // Only Image, the name query and Env are taken from the create request; the real
            // engine also applies the other config fields, such as Cmd and Labels.
            var created = new Container(containerID, found, query["name"] ?? containerID[..12], body["Env"]?.AsArray().Select(e => (string)e!).ToList() ?? []);
            containers[created.Id] = created;
            return Send(stream, 201, new { created.Id, Warnings = Array.Empty<string>() });
        case (_, ["containers", _, ..]) when container is null:
            return Send(stream, 404, new { message = $"No such container: {path[1]}" });
        case ("POST", ["containers", _, "start"]):
            if (container!.State == "running")
                return Send(stream, 304, null);
            container.State = "running";
            return Send(stream, 204, null);
        case ("POST", ["containers", _, "stop"]):
            if (container!.State != "running")
                return Send(stream, 304, null);
            container.State = "exited";
            container.Attached.ForEach(s => s.Dispose());
            return Send(stream, 204, null);
        case ("DELETE", ["containers", _]):
            if (container!.State == "running" && query["force"] is not ("1" or "true"))
                return Send(stream, 409, new { message = $"You cannot remove a running container {container.Id}. Stop the container before attempting removal or force remove" });
            containers.Remove(container.Id);
            container.Attached.ForEach(s => s.Dispose());
            return Send(stream, 204, null);
        case ("POST", ["containers", _, "attach"]):
            Hijack(stream);
            container!.Attached.Add(stream);
            return false;
        case ("POST", ["containers", _, "exec"]):
            if (container!.State != "running")
                return Send(stream, 409, new { message = $"Container {container.Id} is not running" });
            var execID = Hex(Guid.NewGuid().ToString());
            // Only Cmd is kept, so a Tty request is ignored; the real engine sends a tty exec as a
            // raw stream without frame headers.
            execs[execID] = (container, body!["Cmd"]!.AsArray().Select(a => (string)a!).ToArray());
            return Send(stream, 201, new { Id = execID });
        case ("POST", ["exec", var id, "start"]) when execs.Remove(id, out var exec):
            Hijack(stream);
            Task.Run(() => RunExec(stream, exec.Container, exec.Cmd));
            return false;
        default:
            return Send(stream, 404, new { message = "page not found" });
    }
}

// Runs the command on this machine and sends stdout and stderr as frames, then ends the stream.
void RunExec(Stream stream, Container container, string[] cmd)
{
    using (stream)
    {
        try
        {
            var start = new ProcessStartInfo(cmd[0]) { RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true };
            cmd.Skip(1).ToList().ForEach(start.ArgumentList.Add);
            container.Env.ForEach(e => start.Environment[e[..e.IndexOf('=')]] = e[(e.IndexOf('=') + 1)..]);
            using var process = Process.Start(start)!;
            process.StandardInput.Close();
            var error = new MemoryStream();
            var errorCopy = process.StandardError.BaseStream.CopyToAsync(error);
            var output = new MemoryStream();
            process.StandardOutput.BaseStream.CopyTo(output);
            errorCopy.Wait();
            process.WaitForExit();
            // Output is sent only after the process exits, all stdout before all stderr, unlike
            // the real engine, which streams frames as they are produced.
            Frame(stream, 1, output.ToArray());
            Frame(stream, 2, error.ToArray());
        }
        catch (Exception ex) when (ex is not IOException)
        {
            Frame(stream, 2, Encoding.UTF8.GetBytes($"OCI runtime exec failed: {ex.Message}\n"));
        }
    }
}

static void Frame(Stream stream, byte kind, byte[] data)
{
    if (data.Length == 0)
        return;
    var header = new byte[8];
    header[0] = kind;
    BinaryPrimitives.WriteUInt32BigEndian(header.AsSpan(4), (uint)data.Length);
    stream.Write(header);
    stream.Write(data);
}

// Docker.DotNet asks for no upgrade, so the engine answers 200 with no length and the connection carries the stream.
static void Hijack(Stream stream) =>
    stream.Write(Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Type: application/vnd.docker.raw-stream\r\n\r\n"));

static bool Send(Stream stream, int status, object? answer)
{
    var body = answer is null ? [] : Encoding.UTF8.GetBytes(answer as string ?? JsonSerializer.Serialize(answer));
    var type = answer is string ? "text/plain" : "application/json";
    stream.Write(Encoding.ASCII.GetBytes($"HTTP/1.1 {status} {(status < 300 ? "OK" : "Error")}\r\nContent-Type: {type}\r\nContent-Length: {body.Length}\r\n\r\n"));
    stream.Write(body);
    return true;
}

static string? ReadLine(Stream stream)
{
    var line = new StringBuilder();
    for (int b = stream.ReadByte(); b != '\n'; b = stream.ReadByte())
    {
        if (b < 0)
            return line.Length > 0 ? line.ToString() : null;
        if (b != '\r')
            line.Append((char)b);
    }
    return line.ToString();
}

static string Hex(string seed) => Convert.ToHexStringLower(SHA256.HashData(Encoding.UTF8.GetBytes(seed)));

record Image(string Repo, string Tag, string Id)
{
    public DateTimeOffset Created { get; } = DateTimeOffset.UtcNow;
}

record Container(string Id, Image Image, string Name, List<string> Env)
{
    public DateTimeOffset Created { get; } = DateTimeOffset.UtcNow;
    public string State { get; set; } = "created";
    public List<Stream> Attached { get; } = [];
}
