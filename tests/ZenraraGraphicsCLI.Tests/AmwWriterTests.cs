using System;
using System.Text;
using Xunit;
using Zenrara;

/// <summary>The writer that saving a diagram (.amw) writes through.</summary>
public class AmwWriterTests
{
    [Fact]
    public void AFailedFlushOnCloseReachesTheSave()
    {
        // /dev/full takes the open and the buffered line, and fails when the close flushes them.
        var writer = new CZenraraStreamWriter("/dev/full", Encoding.Unicode);
        writer.DoPrintLine("!@!xx");
        Assert.ThrowsAny<Exception>(() => writer.DoClose());
    }
}
