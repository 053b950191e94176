/*
 * Runs the VestHost program in memory. It loads the assembly that holds CHWLockCheck, feeds it a
 * script, and captures what is written as trimmed lines. The tests then check the echoed results
 * of InitializeHWLockSettings and CheckHWLock.
 */
using System.IO;
using System.Linq;
using Xunit;

// CHWLockCheck made by its ProgId and run from the host example; the Sentinel stand-in has no key.
public class CHWLockCheckTests
{
    static string[] Run(string session)
    {
        var output = new StringWriter();
        VestHost.Program.Run(new[] { "--load", typeof(VESTHWLockCheck985.CHWLockCheck).Assembly.Location },
            new StringReader("new key CHWLockCheck_NET.CHWLockCheck\n" + session), output);
        return output.ToString().Split('\n').Select(l => l.Trim()).ToArray();
    }

    [Fact]
    public void InitializeReportsThatNoKeyIsFound()
    {
        var lines = Run("call key InitializeHWLockSettings \"\" 0 false \"\"\ncall key CheckHWLock\n");
        // The first two output lines come before the call's result and are skipped.
        Assert.Equal(new[] { "InitializeHWLockSettings -> False", "ErrorMsg = First unit read error return code is 3.", "retCode = 3" }, lines.Skip(2).Take(3));
        Assert.Contains("CheckHWLock -> False", lines);
    }

    [Fact]
    public void NetworkLicenceWithBlankServerIsRefusedBeforeTheKeyIsAsked()
    {
        var lines = Run("call key InitializeHWLockSettings \"\" 0 true \" \"\n");
        // The message differs from the read-error message, so the blank server name is rejected
        // first.
        Assert.Equal(new[] { "InitializeHWLockSettings -> False", "ErrorMsg = Invalidservername" }, lines.Skip(2).Take(2));
    }
}
