using Castle.DynamicProxy;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Utility;
using SQLite;
using Xunit;

namespace SiMonCommon.Tests;

/// <summary>
/// Tests that use the shared SQLite file at CommonApplicationData/SiMon (the handler is a process-wide
/// singleton on that fixed path) run one after the other and remove the rows they add.
/// </summary>
[CollectionDefinition(Name)]
public class LocalStorageCollection { public const string Name = "LocalStorage"; }

internal static class TestSupport
{
    private static readonly ProxyGenerator _Generator = new();

    /// <summary>
    /// clsCacheBase is abstract and its concrete cache lives in IxvaNor.Library, so the base class runs through a proxy.
    /// </summary>
    public static clsCacheBase NewCache() => _Generator.CreateClassProxy<clsCacheBase>();

    public static T Proxy<T>(Func<IInvocation, object?> answer) where T : class
        => _Generator.CreateInterfaceProxyWithoutTarget<T>(new Answer(answer));

    public static T ClassProxy<T>(params object[] ctorArgs) where T : class
        => (T)_Generator.CreateClassProxy(typeof(T), ctorArgs);

    private sealed class Answer(Func<IInvocation, object?> answer) : IInterceptor
    {
        public void Intercept(IInvocation invocation) => invocation.ReturnValue = answer(invocation);
    }

    public static async Task DeleteSettingRows(string key)
    {
        var db = (await SQLiteLocalStorageHandler.Instance).DBConn;
        await db.Table<clsStringIntegerKeyVal>().DeleteAsync(x => x.Key == key);
        await db.Table<clsStringStringKeyVal>().DeleteAsync(x => x.Key == key);
        await db.Table<clsStringBoolKeyVal>().DeleteAsync(x => x.Key == key);
    }

    public static SQLiteAsyncConnection OpenStorageFile() => new(Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), SQLiteLocalStorageHandler.SiMonDirectory,
        SQLiteLocalStorageHandler.DefaultDatabaseFilename));
}

/// <summary>A credential store in memory (the OS store is Windows only).</summary>
internal sealed class DictionaryCredentialHandler : ICredentialHandler
{
    public Dictionary<string, string> Stored { get; } = [];
    public bool TryReadCredential(string id, out string password) => Stored.TryGetValue(id, out password!);
    public void WriteCredential(string id, string username, string password) => Stored[id] = password;
    public bool DeleteCredential(string id) => Stored.Remove(id);
    public List<string> GetCredentialIDs() => Stored.Keys.ToList();
}
