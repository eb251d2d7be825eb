using System.Reflection;
using Xunit;
using Zenrara;

/// <summary>The multiplier that the lavaan export writes before a term of a multiple-group model.</summary>
public class LavaanExportTests
{
    [Fact]
    public void ABlankLabelBesideATextLabelBecomesNA()
    {
        MethodInfo premultiplyByVec = typeof(CZenraraStreamWriter).Assembly.GetType("Zenrara.ModExportToLavaan")
            .GetMethod("PremultiplyByVec", BindingFlags.NonPublic | BindingFlags.Static);
        // One object, labelled "a" in group 1 and blank in group 2.
        string multiplier = (string)premultiplyByVec.Invoke(null, new object[] { new string[,] { { "a", "" } }, 1 });
        Assert.Equal("c(a,NA) * ", multiplier);
    }
}
