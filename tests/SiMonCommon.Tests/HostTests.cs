using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using Newtonsoft.Json.Linq;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.ReturnValues;
using SiMon_Common.Services;
using SiMonHost;
using WebSockets.Common;
using WebSockets.Server;
using Xunit;

namespace SiMonCommon.Tests;

/// <summary>
/// A router on loopback with the host stand-in joined as host of a fresh network; the viewer side logs in through it.
/// </summary>
[Collection(LocalStorageCollection.Name)]
public class HostTests : IAsyncLifetime
{
    /// <summary>
    /// A new network GUID per test, so a host from another test can never answer.
    /// </summary>
    private readonly string _Network = Guid.NewGuid().ToString();
    private readonly string _DataFile = Path.GetTempFileName();
    private WebServer _Router = null!;
    private HostStandIn _Host = null!;
    private int _Port;

    public async Task InitializeAsync()
    {
        // One admin user and one numeric datapoint, which the login and push tests use.
        File.WriteAllText(_DataFile, """
            { "users": [ { "name": "anna", "password": "anna-pw", "type": "Admin" } ],
              "datapoints": [ { "name": "Hall.Temp", "type": "Numeric", "values": [ { "time": "2024-05-01T10:00:00", "value": 20.5 } ] } ] }
            """);
        var logger = new WebSocketLogger();
        _Router = new WebServer(new ServiceFactory(null, logger), logger);
        // Listen returns the port it bound, which both the host and the login services connect to.
        _Port = _Router.Listen();
        _Host = new HostStandIn(_DataFile);
        Assert.True(await _Host.ConnectAsync("127.0.0.1", _Port, _Network));
    }

    public Task DisposeAsync()
    {
        _Host.Close();
        _Router.Dispose();
        File.Delete(_DataFile);
        return Task.CompletedTask;
    }

    private ProfileLoginService LoginService(string password, DictionaryCredentialHandler credentials, List<string> notifications)
    {
        // The dialog proxy answers a password request with the given password; for any other call
        // it records the first argument as a notification and returns true.
        var dialog = TestSupport.Proxy<ISimonDialogService>(i =>
        {
            if (i.Method.Name == nameof(ISimonDialogService.SendPasswordRequest))
                return Task.FromResult<PasswordDialogResult>(new PasswordInput(password, true));
            notifications.Add((string)i.Arguments[0]);
            return Task.FromResult(true);
        });
        // The same credential handler backs the local storage and the credential service, so the
        // test can inspect which passwords were stored.
        return new ProfileLoginService(dialog, new DefaultLocalStorageService(new DefaultCredentialService(credentials)), new ProfileStringService(),
            new DefaultCredentialService(credentials), new DefaultHostLoginService("127.0.0.1", _Port, 80));
    }

    [Fact]
    public async Task LoginByProfileName_LogsInThroughTheRouter_AndRemembersOnlyTheRightPassword()
    {
        var storage = new DefaultLocalStorageService(new DefaultCredentialService(new DictionaryCredentialHandler()));
        // The profile is stored on its own handler; only the LoginService handler collects
        // passwords.
        var profile = clsUserProfile.CreateUser("anna", _Network, false, "", "", true);
        await storage.UpdateOrInsertUserProfile(profile);
        try
        {
            var credentials = new DictionaryCredentialHandler();
            var notifications = new List<string>();
            // The profile name has the form login@network/index; index 0 is this profile.
            var wrong = await LoginService("wrong", credentials, notifications).LoginProfileByProfileName($"anna@{_Network}/0");
            Assert.Equal((UnsuccessfulHostRequestReason.CouldNotLogin, UnsuccessfulHostRequestReason.Unknown),
                (wrong.HostLoginResult.UnsuccessfulReason, wrong.HostLoginResult.UnsuccessfulDetailReason));
            // A failed login stores no password.
            Assert.Empty(credentials.Stored);

            var result = await LoginService("anna-pw", credentials, notifications).LoginProfileByProfileName($"anna@{_Network}/0");
            Assert.True(result.HostLoginResult.WasSuccessful);
            Assert.Equal(profile.ID, result.Profile.ID);
            // After a successful login, the password is stored for the profile.
            Assert.Equal("anna-pw", new DefaultCredentialService(credentials).ReadCredentials(profile));
            result.HostLoginResult.ResultingSocket.ManuallyClose();

            // Index 1 matches no stored profile.
            var unknown = await LoginService("anna-pw", credentials, notifications).LoginProfileByProfileName($"anna@{_Network}/1");
            Assert.Equal((null, UnsuccessfulHostRequestReason.ProfileNotFound), (unknown.Profile, unknown.HostLoginResult.UnsuccessfulReason));
            // One notification per failed login, in order; the successful login adds none.
            Assert.Equal(["Login not successful", "Profile not found"], notifications);
        }
        finally { await storage.RemoveStoredProfile(profile); }
    }

    [Fact]
    public async Task PushedValue_IsHeldByTheHost()
    {
        var login = await new DefaultHostLoginService("127.0.0.1", _Port, 80).GetLogin(false, 10)
            .TryLoginAsync(_Network, true, "anna", "anna-pw");
        Assert.True(login.WasSuccessful);
        var socket = login.ResultingSocket;
        var held = new TaskCompletionSource<string>();
        // Waits for a realtimedk message from the host whose data begins with the datapoint name.
        socket.JObjectReceived += (_, j) =>
        {
            if ((string?)j["m"] == "realtimedk" && ((string?)j["d"])?.StartsWith("Hall.Temp|") == true) held.TrySetResult((string)j["d"]!);
        };
        var cache = TestSupport.NewCache();
        var dk = new clsDataKonfig { sName = "Hall.Temp", valuetyp = clsDataKonfig.DataKonfigTyp._Numeric };
        cache.DKCacheAdd(ref dk);
        var errors = new List<object>();
        // The logger proxy collects the first argument of every call, so errors can be checked
        // instead of thrown.
        var service = new DataKonfigPushService(cache, TestSupport.ClassProxy<clsWebsocketSenderBase>(cache, socket, new StrongReferenceMessenger(), null!, false),
            TestSupport.Proxy<ILogger>(i => { errors.Add(i.Arguments[0]); return null; }));

        service.PushDataKonfigValue("Hall.Temp", "23.5");
        // A null value is expected to be logged as a NullReferenceException rather than thrown.
        service.PushDataKonfigValue(dk, null!);

        // The "23.5" sent is echoed back as "23,5".
        Assert.StartsWith("Hall.Temp|23,5|", await held.Task.WaitAsync(TimeSpan.FromSeconds(10)));
        Assert.IsType<NullReferenceException>(Assert.Single(errors));
        socket.ManuallyClose();
    }
}
