/*
 * Constructing an instance loads the Bayes settings into CConfig.BayesConfiguration, and the
 * nested ALG enum names the proposal algorithms that the sampler code switches on.
 */
using ClassLibrary1;
using System.Runtime.InteropServices;

namespace Zenrara.NSBayes
{
	[ProgId("CPersist_NET.CPersist")]
	internal class CBayesPersist
		{
			private void Class_Initialize_Renamed()
			{
			CConfig.GetConfiguration();
		}

			public CBayesPersist()
			{
				Class_Initialize_Renamed();
			}

		

		public enum ALG : int
			{
				RandomWalk,
				Independence,
				Langevin,
				SuperLangevin,
				Hamiltonian,
				HamiltonianR,
				RandomWalkRescaled,
				ShrinkFromMean,
				ShrinkFromMLE
		}

		
	}
}
