/*
 * Checks that CValue, built over a fitted example model, reports the engine's own estimates: a
 * direct path's weight as its total effect, the engine's implied covariance, and zero indirect
 * effect, since wordmean depends on verbal only through that path.
 */
using SyleLia;
using Xunit;

public class CustomEstimandTests
{
	[Fact]
	public void CustomEstimandReadsTheEstimatesThroughCValue()
	{
		ZenraraEngine sem = EngineLibTests.ExampleModel("EngineLibEstimand");
		CValue v = new CValue(sem, 1);
		double weight = sem.GetEstimate(ZenraraEngine.TMatrixID.PathsMeansIntercepts, "wordmean", "verbal");
		Assert.Equal(weight, v.GetTotalEffectsElement("wordmean", "verbal"), 10);
		Assert.Equal(sem.GetEstimate(ZenraraEngine.TMatrixID.ImpliedCovariances, "visperc", "wordmean"), v.ImpliedCovariance(v.VariableFromName("visperc"), v.VariableFromName("wordmean")), 10);
		Assert.Equal(0.0, v.GetIndirectEffectsElement("wordmean", "verbal"), 10);
		sem.Dispose();
	}
}
