/*
 * Tests the seed manager by writing its settings file, creating a manager and checking the seeds
 * that NextSeed returns and the log it keeps. The log is deleted whenever a manager is made, so a
 * log's length counts only that manager's calls.
 */
using System;
using System.IO;
using ClassLibrary1;
using PZenraraSeedManager3;
using Xunit;

public class SeedManagerTests
{
    static SeedManagerTests()
    {
        // Keeps the seed settings and log of the tests out of the user's own folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "seed-tests-" + Guid.NewGuid().ToString("N")));
    }

    private static CZenraraSeedManager3 Manager(string settings)
    {
        File.WriteAllText(Su.GetConfigFilesFolder() + "GlobalSeed.config2", settings);
        CZenraraSeedManager3 m = new CZenraraSeedManager3(false);
        // Clearing the log here makes each manager's log start empty.
        if (File.Exists(m.PersistFile())) File.Delete(m.PersistFile());
        return m;
    }

    private static string[] Log(CZenraraSeedManager3 m)
    {
        return File.Exists(m.PersistFile()) ? File.ReadAllLines(m.PersistFile()) : new string[0];
    }

    [Fact]
    public void NextSeedHandsOutTheSeedThenAdvancesItByTheOptionAndLogsIt()
    {
        CZenraraSeedManager3 m = Manager("seed = -1\nseedoption = 0\nkeeplog = 1\n");
        Assert.Equal(-1, m.NextSeed("Bayesian"));
        // From −1 the next seed is 1, so zero is skipped.
        Assert.Equal(1, m.NextSeed("SpecSearch"));
        Assert.Equal(2, m.NextSeed("SpecSearch"));
        string[] log = Log(m);
        // Each call logs four lines, with the seed first and the caller's name fourth, so three
        // calls give 12.
        Assert.Equal(12, log.Length);
        Assert.Equal(new[] { "-1", "1", "2" }, new[] { log[0], log[4], log[8] });
        Assert.Equal("Bayesian", log[3]);

        m = Manager("seed = 2147483647\nseedoption = 0\nkeeplog = 0\n");
        Assert.Equal(int.MaxValue, m.NextSeed("x"));
        // Advancing past int.MaxValue wraps to int.MinValue.
        Assert.Equal(int.MinValue, m.NextSeed("x"));
        Assert.Empty(Log(m));

        m = Manager("seed = 77\nseedoption = 2\nkeeplog = 1\n");
        Assert.Equal(77, m.NextSeed("x"));
        // Option 2 hands out the same seed every time.
        Assert.Equal(77, m.NextSeed("x"));
        Assert.Equal(8, Log(m).Length);

        m = Manager("seed = 77\nseedoption = 1\nkeeplog = 1\n");
        Assert.Equal(77, m.NextSeed("x"));
        // Option 1 gives a nonzero next seed, and the settings file still holds that option
        // afterwards.
        Assert.NotEqual(0, m.NextSeed("x"));
        Assert.Contains("seedoption = 1", File.ReadAllText(Su.GetConfigFilesFolder() + "GlobalSeed.config2"));
    }
}
