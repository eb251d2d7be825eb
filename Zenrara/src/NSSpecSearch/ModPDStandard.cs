/*
 * Records, for each element in the path-diagram element collection, whether it is a covariance,
 * whether it is a path and its optional setting, then writes those records to an open file.
 * SetPDStandard must run first to fill the shared snapshot. If it has not run, N is 0 and
 * WritePDStandard writes only the count.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using Zenrara.NSSpecSearch;

namespace Zenrara.NSSpecSearch
{
    static class ModPDStandard
    {
        public struct Tpde
        {
            public bool IsPath;
            public bool IsCovariance;
            public short IsOptional;
        }


        private static Tpde[] OldElements;
        private static int N;

        public static void SetPDStandard()
        {
            PDElement aElement;
            int i;

            N = Pd.PDElements.Count;
            // Slot 0 is left unused so indices match the 1-based element collection.
            OldElements = new Tpde[N + 1];
            for (i = 1; i <= N; i++)
            {
                aElement = Pd.PDElements[i];
                OldElements[i].IsCovariance = aElement.IsCovariance();
                OldElements[i].IsPath = aElement.IsPath();
                OldElements[i].IsOptional = ModSpecSearch.SpecSearch.IsOptional(aElement);
            }
        }

        public static void WritePDStandard(int FileNumber)
        {
        // Record number -1 writes at the current file position, so the count comes first and is
        // followed by the N records in element order.
        Microsoft.VisualBasic.FileSystem.FilePut(FileNumber, N, -1L);
            int i;

            for (i = 1; i <= N; i++)
            {
        Microsoft.VisualBasic.FileSystem.FilePut(FileNumber, OldElements[i], -1L);
            }
        }
    }
}
