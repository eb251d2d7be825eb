/*
 * Contract for declaring estimands and computing them against a ZenraraEngine, returning a string.
 */
namespace SyleLia
{
	public interface IEstimand
	{
		void DeclareEstimands();

		string CalculateEstimands(ZenraraEngine sem);
	}
}
