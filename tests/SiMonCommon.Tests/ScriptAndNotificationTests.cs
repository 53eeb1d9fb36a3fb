/*
 * Exercises three services: the SQL Server init script builder, the notification manager
 * registered through dependency injection, and the tracing activity log. Each test builds its
 * service fresh and checks only results visible from outside.
 */
using Microsoft.Extensions.DependencyInjection;
using SiMon_Common.Services;
using SiMon_Common.Services.Notifications;
using SiMon_Common.ViewModels;
using Xunit;

namespace SiMonCommon.Tests;

public class ScriptAndNotificationTests
{
    [Fact]
    public void InitScript_CreatesTheUserAndTheThreeDatabases_OnlyWithUserAndPassword()
    {
        var builder = new SqlServerInitScriptBuilder().SetAdminUser("ad]min").SetAdminPassword("pa'ss");
        string script = builder.CreateInitScript().AsT0.Value;
        // The bracket in the login name is doubled inside [ ] and the quote in the password is
        // doubled inside ' ', the usual T-SQL escaping.
        Assert.Contains("CREATE LOGIN [ad]]min] WITH PASSWORD = 'pa''ss'", script);
        foreach (var db in new[] { "simonc", "simonh", "simond" })
            Assert.Contains($"CREATE DATABASE [{db}];", script);
        // Building again on the same builder gives the identical script.
        Assert.Equal(script, builder.CreateInitScript().AsT0.Value);

        // Without a password, CreateInitScript returns the second case, whose message names the
        // missing setting.
        Assert.Equal("Set admin password", new SqlServerInitScriptBuilder().SetAdminUser("admin").CreateInitScript().AsT1.Value.Message);
    }

    [Fact]
    public void NotificationManager_AnswersAQuestion_AndHidingUnansweredCancels()
    {
        var manager = new ServiceCollection().AddNotificationManager<BaseNotificationDetailViewModel>()
            .BuildServiceProvider().GetRequiredService<INotificationManagerService>();
        var question = manager.ShowYesNoCancel("Save?", "Save the dashboard?");
        var other = manager.ShowYesNoCancel("Close?", "Close the window?");
        Assert.Equal([question, other], manager.Notifications);

        question.SelectCommand.Execute(QuestionNotificationResult.Yes);
        other.StartHidingNotificationCommand.Execute(null);

        // Both results are already settled, so WaitForSelection returns at once: Yes for the
        // answered question, Cancel for the one hidden without an answer.
        Assert.Equal(QuestionNotificationResult.Yes, question.WaitForSelection());
        Assert.Equal(QuestionNotificationResult.Cancel, other.WaitForSelection());
        Assert.Empty(manager.Notifications);
    }

    [Fact]
    public void ActivityLog_KeepsTheAddedEntries()
    {
        var log = new TracingActivityLogService();
        log.AddToActivityLog("Dashboard saved");
        Assert.Equal("Dashboard saved", Assert.Single(log.ActivityLogItems).Message);
    }
}
