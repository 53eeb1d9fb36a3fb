/*
 * Runs a WebServer on a local port with a temporary web root and drives it through raw
 * ClientWebSocket connections, HttpClient and the library's own WebSocketClient. Clients join
 * /router with Network and IsHost headers; the tests check that viewer frames reach the host and
 * host answers reach the viewer, that a network accepts one host, that host pings are answered,
 * that files are served and unknown paths refused, and that frames arrive marked as encrypted.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.WebSockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using WebSockets.Client;
using WebSockets.Common;
using WebSockets.Server;
using Xunit;

namespace WebSockets.Tests
{
	public class RouterTests : IDisposable
	{
		private readonly string _webRoot = Directory.CreateTempSubdirectory().FullName;
		private readonly WebServer _server;
		private readonly int _port;
		/// <summary>
		/// Every test instance uses its own random network name, sent in the Network header of each
		/// Join.
		/// </summary>
		private readonly string _network = Guid.NewGuid().ToString();

		public RouterTests()
		{
			var logger = new WebSocketLogger();
			_server = new WebServer(new ServiceFactory(_webRoot, logger), logger);
			// Listen returns the port used in every URL below.
			_port = _server.Listen();
		}

		public void Dispose()
		{
			_server.Dispose();
			Directory.Delete(_webRoot, true);
		}

		private async Task<ClientWebSocket> Join(bool isHost, ClientWebSocket socket = null, string path = "/router")
		{
			socket ??= new ClientWebSocket();
			// Keeps the HTTP status and response headers of the upgrade, which the tests read for
			// the service ID and for refused connections.
			socket.Options.CollectHttpResponseDetails = true;
			socket.Options.SetRequestHeader("Network", _network);
			socket.Options.SetRequestHeader("IsHost", isHost.ToString());
			await socket.ConnectAsync(new Uri($"ws://127.0.0.1:{_port}{path}"), new CancellationTokenSource(5000).Token);
			return socket;
		}

		private static Task Send(ClientWebSocket socket, string text, bool endOfMessage = true)
		{
			return socket.SendAsync(Encoding.UTF8.GetBytes(text), WebSocketMessageType.Text, endOfMessage, CancellationToken.None);
		}

		private static async Task<string> Receive(ClientWebSocket socket)
		{
			var message = new MemoryStream();
			var buffer = new byte[8192];
			WebSocketReceiveResult result;
			do
			{
				// A frame can end before the message does, so chunks are appended until
				// EndOfMessage; each read times out after 5 seconds.
				result = await socket.ReceiveAsync(buffer, new CancellationTokenSource(5000).Token);
				message.Write(buffer, 0, result.Count);
			} while (!result.EndOfMessage);
			return Encoding.UTF8.GetString(message.ToArray());
		}

		[Fact]
		public async Task ViewerFrameReachesHostAndAnswerReachesViewer()
		{
			using var host = await Join(true);
			using var viewer = await Join(false);
			// The server returns the viewer's ID in the WebSocketServiceID response header, and
			// both messages are addressed with it.
			var viewerId = viewer.HttpResponseHeaders["WebSocketServiceID"].First();

			// a large message in two fragments
			var request = new JObject { ["m"] = "viewerrequest", ["clientID"] = viewerId, ["d"] = new string('x', 70000) }.ToString();
			// The first 100 characters go as a non-final frame and the rest as the final one; the
			// host must get them back as one identical message.
			await Send(viewer, request.Substring(0, 100), false);
			await Send(viewer, request.Substring(100));
			Assert.Equal(request, await Receive(host));

			var answer = new JObject { ["m"] = "hostanswer", ["clientID"] = viewerId }.ToString();
			await Send(host, answer);
			Assert.Equal(answer, await Receive(viewer));
		}

		[Fact]
		public async Task SecondHostOfNetworkIsRefused()
		{
			using var host = await Join(true);
			var second = new ClientWebSocket();
			await Assert.ThrowsAsync<WebSocketException>(() => Join(true, second));
			// The refused upgrade surfaces as a WebSocketException, and the response status is 403
			// Forbidden.
			Assert.Equal(HttpStatusCode.Forbidden, second.HttpStatusCode);
		}

		[Fact]
		public async Task HostPingIsAnswered()
		{
			using var host = await Join(true);
			await Send(host, "{\"m\":\"hostrouterpingreq\"}");
			Assert.Equal("routerhostpingansw", (string)JObject.Parse(await Receive(host))["m"]);
		}

		[Fact]
		public async Task ServesFilesAndRejectsUnknownPaths()
		{
			File.WriteAllText(Path.Combine(_webRoot, "index.html"), "<p>SiMon</p>");
			using var http = new HttpClient();
			var response = await http.GetAsync($"http://127.0.0.1:{_port}/index.html");
			Assert.Equal("<p>SiMon</p>", await response.Content.ReadAsStringAsync());
			Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType);

			var socket = new ClientWebSocket();
			// A WebSocket request to a path other than /router is answered with 400 Bad Request.
			await Assert.ThrowsAsync<WebSocketException>(() => Join(false, socket, "/unknown"));
			Assert.Equal(HttpStatusCode.BadRequest, socket.HttpStatusCode);
		}
	
		[Fact]
		public async Task WebSocketClientsExchangeEncryptedFramesThroughRouter()
		{
			var uri = new Uri($"ws://127.0.0.1:{_port}/router");
			using var host = new WebSocketClient(true, new WebSocketLogger());
			using var viewer = new WebSocketClient(true, new WebSocketLogger());
			var hostOpened = new TaskCompletionSource();
			var viewerOpened = new TaskCompletionSource();
			var atHost = new TaskCompletionSource<Events.TextFrameEventArgs>();
			var atViewer = new TaskCompletionSource<Events.TextFrameEventArgs>();
			var viewerClosed = new TaskCompletionSource();
			host.ConnectionOpened += (sender, e) => hostOpened.SetResult();
			host.TextFrame += (sender, e) => atHost.SetResult(e);
			viewer.ConnectionOpened += (sender, e) => viewerOpened.SetResult();
			viewer.TextFrame += (sender, e) => atViewer.SetResult(e);
			viewer.ConnectionClosed += (sender, e) => viewerClosed.SetResult();
			// OpenBlocking is started on the thread pool without awaiting it; the test instead
			// waits up to 5 seconds for ConnectionOpened, and the viewer is started only after the
			// host is open.
			_ = Task.Run(() => host.OpenBlocking(uri, _network, true, false, "", "", "*"));
			await hostOpened.Task.WaitAsync(TimeSpan.FromSeconds(5));
			_ = Task.Run(() => viewer.OpenBlocking(uri, _network, false, false, "", "", "*"));
			await viewerOpened.Task.WaitAsync(TimeSpan.FromSeconds(5));

			viewer.SendJObjectAfterEncryption(new JObject { ["m"] = "viewerrequest", ["clientID"] = viewer.WebSocketServiceID });
			var request = await atHost.Task.WaitAsync(TimeSpan.FromSeconds(5));
			// The host receives the frame with WasEncrypted set, and its decrypted text still
			// carries the viewer's ID.
			Assert.True(request.WasEncrypted);
			Assert.Equal(viewer.WebSocketServiceID, (string)JObject.Parse(request.Text)["clientID"]);

			host.SendJObjectAfterEncryption(new JObject { ["m"] = "hostanswer", ["clientID"] = viewer.WebSocketServiceID });
			var answer = await atViewer.Task.WaitAsync(TimeSpan.FromSeconds(5));
			Assert.True(answer.WasEncrypted);
			Assert.Equal("hostanswer", (string)JObject.Parse(answer.Text)["m"]);

			viewer.Dispose();
			// Disposing the viewer must raise its ConnectionClosed event within 5 seconds.
			await viewerClosed.Task.WaitAsync(TimeSpan.FromSeconds(5));
		}
	}
}
