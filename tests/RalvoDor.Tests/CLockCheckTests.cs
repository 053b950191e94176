/*
 * Runs the CLockCheck add-in inside the host program. Each test writes a part in a tab-separated,
 * indented feature format to a temporary file, has the host load the add-in assembly and the part,
 * and drives a session script that creates the lock object and calls CheckAccess with an access
 * type, a title and the application. The output is split into trimmed lines; the tests read the
 * trailing True or False of each CheckAccess line and count notice lines, probing how cavities are
 * counted against a limit of ten.
 */
using System.IO;
using System.Linq;
using Xunit;

// CLockCheck run as the add-in did: from the host example, on a part in the stand-in's format.
public class CLockCheckTests
{
    /// <summary>
    /// One revolved cut with its sketch and a cavity attribute carrying the given CavityType; the
    /// index keeps feature names unique.
    /// </summary>
    static string RevolvedCavity(int i, string cavityType) =>
        $"RevCut\tCavity{i}\n ProfileFeature\tSketch{i}\n Attribute\tVESTCavity{i}\tdefinition=VESTCavity\tparam.CavityType=3:{cavityType}\n";

    static string[] Run(string part, string session)
    {
        var path = Path.GetTempFileName();
        File.WriteAllText(path, part);
        var output = new StringWriter();
        VestHost.Program.Run(new[] { "--load", typeof(RalvoDor.CLockCheck).Assembly.Location, path }, new StringReader("new lock CLockCheck_NET.CLockCheck\n" + session), output);
        return output.ToString().Split('\n').Select(l => l.Trim()).ToArray();
    }

    [Fact]
    public void CheckAccessAnswersEachAccessTypeOnAPartAtTheCavityLimit()
    {
        // Ten cavities, and a slot that does not count.
        var part = string.Concat(Enumerable.Range(1, 10).Select(i => RevolvedCavity(i, "SAE-08"))) + RevolvedCavity(11, "Slot");
        var lines = Run(part, "call lock CheckAccess FullAccess T $app\ncall lock CheckAccess CavityLimit T $app\n" +
            "call lock CheckAccess CavityLimitLessThanOnly T $app\ncall lock CheckAccess NoAccess T $app\ncall lock CheckAccess 9 T $app\n");
        // Ten counted cavities pass CavityLimit but not CavityLimitLessThanOnly, and an unknown
        // type such as 9 is refused.
        Assert.Equal(new[] { "True", "True", "False", "False", "False" }, lines.Where(l => l.StartsWith("CheckAccess")).Select(l => l.Split(' ').Last()));
        // The two refusals each show their notice under the given title.
        Assert.Equal(2, lines.Count(l => l.StartsWith("message: T: ")));
    }

    [Fact]
    public void CavityLimitRefusesPastTenCavities()
    {
        var part = string.Concat(Enumerable.Range(1, 11).Select(i => RevolvedCavity(i, "SAE-08")));
        Assert.Contains("CheckAccess -> False", Run(part, "call lock CheckAccess CavityLimit T $app\n"));
    }

    [Fact]
    public void HoleWizardGroupCountsOneCavityPerSketchPoint()
    {
        var points = string.Concat(Enumerable.Range(1, 11).Select(i => $"\tpoint={i},0,0"));
        // Eleven points in one hole-wizard sketch count as eleven cavities, one past the limit.
        var part = $"AdvHoleWzd\tBHGroup1\n ProfileFeature\tSketch1{points}\n Sketch\tSketch2\n Attribute\tVESTHole1\tdefinition=VESTVIRTUALPART\tparam.FeatureCavityStructure=3:x\n";
        Assert.Contains("CheckAccess -> False", Run(part, "call lock CheckAccess CavityLimit T $app\n"));
    }

    [Fact]
    public void BaseBodyCountsVirtualCavitiesButNotEnvelopes()
    {
        var attributes = string.Concat(Enumerable.Range(1, 10).Select(i => $" Attribute\tVirtual{i}\tdefinition=VESTVIRTUALPART\tparam.VirtualEntityType=3:Cavity\n"));
        // The envelope is not counted, leaving exactly ten: within CavityLimit but not below it.
        var part = "BaseBody\tBody1\n" + attributes + " Attribute\tVirtual11\tdefinition=VESTVIRTUALPART\tparam.VirtualEntityType=3:Envelope\n";
        var lines = Run(part, "call lock CheckAccess CavityLimit T $app\ncall lock CheckAccess CavityLimitLessThanOnly T $app\n");
        Assert.Equal(new[] { "True", "False" }, lines.Where(l => l.StartsWith("CheckAccess")).Select(l => l.Split(' ').Last()));
    }
}
