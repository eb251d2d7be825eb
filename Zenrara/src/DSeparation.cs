/*
 * Finds the pairs of observed variables that a path diagram predicts to be d-separated, and
 * reports each pair's sample partial correlation with its t and p. The model's elements become
 * GraphNode objects. Each path not fixed at zero gives a parent and child link, and each
 * covariance not fixed at zero becomes an extra unnamed parent of its two variables. Every subset
 * Z of observed variables is visited by treating the inZ flags as a binary counter; for each
 * subset, inZPlus is marked and route tracing from each observed node outside Z finds the pairs
 * that stay unconnected, which are kept in ZSubsetsWithSeparatedPairs. Partials come from the
 * engine's covariance matrix, scaled to correlations, swept on the Z variables and scaled again,
 * and are shown in a grid window or an XML output table. The static lists are shared between
 * calls, so MakeDSeparationLists must fill AllNodes, ObservedNodes and ZSubsetsWithSeparatedPairs
 * before any partial-correlation method runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using ClassLibrary1;
using MathNet.Numerics;

using SyleLia;
using Microsoft.VisualBasic;

namespace Zenrara
{
    /// <summary>
    /// DSeparation.xaml を使用する対話ロジック
    /// </summary>
    public partial class DSeparation : System.Windows.Window
    {

        /// <summary>
        /// Each Z subset that separates at least one pair, in enumeration order; rebuilt by
        /// MakeDSeparationLists and read by the partial-correlation, grid and preview code.
        /// </summary>
        private static List<SubsetThatHasSeparatedPairs> ZSubsetsWithSeparatedPairs;
        /// <summary>
        /// One grid row per stored pair, rebuilt each time the preview window is shown and bound to
        /// it as ItemsSource.
        /// </summary>
        private static List<CSeparatedPairsFlattened> SeparatedPairsFlattened;
        /// <summary>
        /// Nodes whose element is an observed variable, in model order. Their inZ flags are the
        /// bits of the subset counter, and their rcIndexForOutputMatrices values locate them in the
        /// engine matrices.
        /// </summary>
        private static List<GraphNode> ObservedNodes;
        /// <summary>
        /// Set by CalculateAndStorePartials and read lazily by the grid's t and p properties, so it
        /// has to be set before the window displays those columns.
        /// </summary>
        private static int SampleSizeForDSeparation = 0; //used for CSeparatedPairs computing T and P

        public DSeparation()
        {
            // Builds the XAML-declared controls (TheGrid, TheSplitter, TheTextBox, theGridView)
            // that the static methods resize and fill after construction.
            InitializeComponent();
        }

        /// <summary>
        /// Route state of a node during tracing. NotReachedYet is the default value, so a new node
        /// starts off every route. Any other value stops a route from re-entering the node, and the
        /// two direction values record how the route arrived.
        /// </summary>
        public enum ReachedEnum
        {
            NotReachedYet,
            StartOfRoute,
            ReachedByMovingDownstream,
            ReachedByMovingUpstream
        }
        /// <summary>
        /// One vertex of the causal graph: a model variable, or, when variable is null, the added
        /// common parent that stands for a covariance. Several fields are per-subset scratch state
        /// that is overwritten on each pass of the subset loop.
        /// </summary>
        public class GraphNode
        {
            public PDElement variable;
            public string alternateVariableName;
            /// <summary>
            /// Latent and covariance nodes never become endpoints of a connected pair, because
            /// MarkPairAsConnected skips any node with this false. Routes can still pass through
            /// them.
            /// </summary>
            public bool isObserved;
            public List<GraphNode> parentNodes;
            public List<GraphNode> childNodes;
            /// <summary>
            /// Set when a covariance not fixed at zero touches the variable; an unique variable
            /// without it is dropped from the graph.
            /// </summary>
            public bool isCorrelated;
            /// <summary>
            /// Membership in the current conditioning set. For observed nodes it is one bit of the
            /// counter in NextSubset; for all other nodes it keeps its default of false.
            /// </summary>
            public bool inZ;
            /// <summary>
            /// True when the node is in Z or has a descendant in Z. A collider on a route lets the
            /// route through only when this is set.
            /// </summary>
            public bool inZPlus;
            /// <summary>
            /// Position of the node in the current list of observed nodes outside Z, used as row
            /// and column of the connection arrays; valid only while that subset is being
            /// processed.
            /// </summary>
            public int indexToNotZ;
            /// <summary>
            /// Row and column of this variable in the engine's covariance matrix, matched by name
            /// ignoring case, or -1 when no row name matches.
            /// </summary>
            public int rcIndexForOutputMatrices;
            public ReachedEnum onRoute;
            /// <summary>
            /// Marks the nodes on the current descent of the inZPlus search; meeting a flagged
            /// child again means the model contains a directed cycle.
            /// </summary>
            public bool flagDescendants;

            //--------------------------------------------------
            public GraphNode(PDElement xVariable)
            {
                // A null element makes the covariance node, which counts as latent. Both link
                // lists start empty and are filled later by CreateNodesForModelCovariances and
                // MakeListsOfParentsAndChildren.
                variable = xVariable;
                if (xVariable != null)
                {
                    isObserved = xVariable.IsObservedVariable();     //true = observed, false = latent
                }
                else
                {
                    isObserved = false;
                }
                parentNodes = new List<GraphNode>();
                childNodes = new List<GraphNode>();
                isCorrelated = false;
                alternateVariableName = "";
            }
            //--------------------------------------------------
            public string GetVariableName()
            {
                // A generated name from NameUnnamedVariables takes priority, so covariance nodes
                // and unnamed variables still get a label in the export.
                if (!string.IsNullOrEmpty(alternateVariableName))
                {
                    return alternateVariableName;
                }
                else
                {
                    return variable.NameOrCaption;
                }
            }
            //--------------------------------------------------
            public override string ToString()
            {
                // Covariance nodes carry no element, so they print as IsNothing instead of a name.
                if (variable == null)
                {
                    return "IsNothing";
                }
                else
                {
                    return variable.NameOrCaption;
                }
            }
        }
        //------------------------------------------------------
        public class GraphEdge
        {
            public GraphNode fromNode;
            public GraphNode toNode;
            //--------------------------------------------------
            public GraphEdge(GraphNode xToNode, GraphNode xFromNode)
            {
                // Arguments arrive as target then source, the reverse of the order the fields are
                // declared in.
                fromNode = xFromNode;
                toNode = xToNode;
            }
        }
        //------------------------------------------------------
        public class SubsetThatHasSeparatedPairs
        {
            /// <summary>
            /// Z, the observed nodes outside it, and the pairs from that outside list that no open
            /// route joins given Z; MarkConnectedNodesForZSubset creates one only when the pair
            /// list is not empty.
            /// </summary>
            public List<GraphNode> zSubset;
            public List<GraphNode> notZSubset;
            public List<DSeparatedPair> dSeparatedPairs;
            public SubsetThatHasSeparatedPairs(List<GraphNode> xZSubset, List<GraphNode> xNotZSubset, List<DSeparatedPair> xDSeparatedPairs)
            {
                zSubset = xZSubset;
                notZSubset = xNotZSubset;
                dSeparatedPairs = xDSeparatedPairs;
            }
        }
        //------------------------------------------------------
        public class DSeparatedPair
        {
            /// <summary>
            /// node1 comes later than node2 in the list of nodes outside Z. partialValue is filled
            /// after the search, or set to MAGICM99 when sample correlations could not be computed.
            /// </summary>
            public GraphNode node1;
            public GraphNode node2;
            public double partialValue;
            public DSeparatedPair(GraphNode xNode1, GraphNode xNode2)
            {
                node1 = xNode1;
                node2 = xNode2;
            }
        }
        //------------------------------------------------------
        public class CSeparatedPairsFlattened
        {
            /// <summary>
            /// Grid row adapter pairing one DSeparatedPair with its subset. Each property is
            /// computed when the grid reads it, from the pair's current partialValue and the shared
            /// SampleSizeForDSeparation.
            /// </summary>
            private readonly SubsetThatHasSeparatedPairs theSubsets;
            private readonly DSeparatedPair thePair;

            public CSeparatedPairsFlattened(SubsetThatHasSeparatedPairs xSubsets, DSeparatedPair xPair)
            {
                theSubsets = xSubsets;
                thePair = xPair;
            }
            private const int DecimalPlaces = 3;
            /// <summary>
            /// With TriState.False, FormatNumber drops the zero before the decimal point, so 0.5
            /// with three places shows as .500.
            /// </summary>
            private Microsoft.VisualBasic.TriState LeadingZero = TriState.False;

            /// <summary>
            /// Reads, for example, as x ⊥ y | z, the same text that the output table and the trace
            /// use.
            /// </summary>
            public string Description => FormatPartialWithoutValue(thePair.node1, thePair.node2, theSubsets.zSubset);
            public string PartialValueDisplay => Convert.ToString(thePair.partialValue);  //nondisplayed column
            public string PartialValueRounded
            {
                get
                {
                    // A pair whose partial was never computed holds MAGICM99 and shows an empty
                    // cell instead of -99.
                    if (thePair.partialValue == MAGICM99)
                    {
                        return "";
                    }
                    else
                    {
                        return Strings.FormatNumber(thePair.partialValue, DecimalPlaces, LeadingZero);
                    }
                }
            }
            public string ZRounded
            {
                get
                {
                    double result;
                    // This column holds the t statistic. MAGICM99 needs no separate test here: r =
                    // -99 has an absolute value above 0.999999, so TFromR returns RTooBigMagic and
                    // the cell is left empty.
                    result = GetTransformedR(thePair.partialValue, SampleSizeForDSeparation, theSubsets.zSubset.Count);
                    if (result == RTooBigMagic)
                    {
                        return "";
                    }
                    else
                    {
                        return Strings.FormatNumber(result, DecimalPlaces, LeadingZero);
                    }
                }
            }
            public string PRounded
            {
                get
                {
                    // The explicit test is needed because PFromTFromR turns r = -99 into p = 1,
                    // which would otherwise show as a real value.
                    if (thePair.partialValue == MAGICM99)
                    {
                        return "";
                    }
                    else
                    {
                        return Strings.FormatNumber(GetPFromTransformedR(thePair.partialValue, SampleSizeForDSeparation, theSubsets.zSubset.Count), DecimalPlaces, LeadingZero);
                    }
                }
            }

            public override string ToString() => Description;
        }
        //======================================================
        private static void DoForEachZSubset(bool showInOutput, XmlOutputter xo, PXMLPackager3.CXMLPackager3 packager, System.Xml.XmlElement tableHeadNode, double[,] correlations, int sampleSize)
        {
            // Partials are first computed and stored for every subset. Then each stored pair
            // becomes one output row, in the same order as the preview list.
            ForEachZSubsetCalculatePartialCorrelationsInNotZ(correlations, sampleSize);
            foreach (SubsetThatHasSeparatedPairs subs in ZSubsetsWithSeparatedPairs)
            {
                foreach (DSeparatedPair sepPair in subs.dSeparatedPairs)
                {
                    ShowPartialWithValue(showInOutput, xo, packager, tableHeadNode, sepPair.partialValue, sepPair.node1, sepPair.node2, subs.zSubset, sampleSize);
                }
            }
        }
        //------------------------------------------------------
        private static void ForEachZSubsetCalculatePartialCorrelationsInNotZ(double[,] correlations, int sampleSize)
        {
            foreach (SubsetThatHasSeparatedPairs subs in ZSubsetsWithSeparatedPairs)
            {
                int n = correlations.GetLength(0);
                double[,] corr = new double[n, n];
                for (int i = 0; i < n; i += 1)
                {
                    for (int j = 0; j < n; j += 1)
                    {
                        corr[i, j] = correlations[i, j];     //matrix copy save because Sweep destroys data
                    }
                }
                // After sweeping each Z variable, the entries between nodes outside Z hold
                // residual covariances given Z. For example, a 2×2 correlation matrix with r,
                // swept on the first variable, leaves 1 − r² as the residual variance of the
                // second.
                foreach (GraphNode inZ in subs.zSubset)
                {
                    Sweep(corr, inZ.rcIndexForOutputMatrices);
                }
                // Scaling that residual block by its own diagonal turns it into partial
                // correlations; only entries between nodes outside Z are meaningful afterwards.
                CalculatePartialCorrelationsInNotZ(corr, subs.notZSubset);
                foreach (DSeparatedPair sepPair in subs.dSeparatedPairs)
                {
                    // Both indices belong to nodes outside Z, because every stored pair was taken
                    // from the list of nodes outside Z.
                    sepPair.partialValue = corr[sepPair.node1.rcIndexForOutputMatrices, sepPair.node2.rcIndexForOutputMatrices];
                }
            }
        }
        //------------------------------------------------------
        private static void ConvertCovariancesToCorrelations(double[,] c)  //in-place conversion
        {
            // Divides each entry by the square roots of its two variances. For example, variances
            // 4 and 9 with covariance 3 give 3 / (2 × 3) = 0.5, and the diagonal becomes 1.
            int n = c.GetLength(0);
            double[] sqrtDiagReciprocal = new double[n];
            for (int i = 0; i < n; i += 1)  //avoid dividing by zero
            {
                // A variance below 1e-10 gets factor zero, which zeroes that variable's whole row
                // and column, diagonal included, instead of dividing by zero.
                if (c[i, i] < 1e-10)
                {
                    sqrtDiagReciprocal[i] = 0;
                }
                else
                {
                    sqrtDiagReciprocal[i] = 1d / Math.Sqrt(c[i, i]);
                }
            }
            for (int i = 0; i < n; i += 1)
            {
                // Only the lower triangle, from the diagonal leftwards, is scaled, and each result
                // is mirrored. The input's upper triangle is overwritten and never read.
                for (int j = i; j >= 0; --j)
                {
                    c[i, j] *= sqrtDiagReciprocal[i] * sqrtDiagReciprocal[j];
                    c[j, i] = c[i, j];
                }
            }
        }
        //------------------------------------------------------
        private static void CalculatePartialCorrelationsInNotZ(double[,] c, List<GraphNode> nodesNotInZ)  //in-place conversion
        {
            // Same scaling as ConvertCovariancesToCorrelations, but limited to the rows and
            // columns of the given nodes, reached through rcIndexForOutputMatrices. Rows and
            // columns of swept Z variables are left as they are.
            int rowcolumn;
            int n = nodesNotInZ.Count;
            double[] sqrtDiagReciprocal = new double[n];
            for (int i = 0; i < n; i += 1)  //avoid dividing by zero
            {
                rowcolumn = nodesNotInZ[i].rcIndexForOutputMatrices;
                // A residual variance below 1e-10, as for a variable fully explained by Z, gives
                // factor zero, so its partials come out as 0 rather than from a division by zero.
                if (c[rowcolumn, rowcolumn] < 1e-10)
                {
                    sqrtDiagReciprocal[i] = 0;
                }
                else
                {
                    sqrtDiagReciprocal[i] = 1d / Math.Sqrt(c[rowcolumn, rowcolumn]);
                }
            }
            // Each cell of the block is scaled separately rather than mirrored. For example,
            // residual variances 0.75 and 0.5 with residual covariance 0.3 give 0.3 / √0.375 ≈
            // 0.49.
            for (int i = 0; i < n; i += 1)   //whole matrix is multiplied
            {
                int nodeOuti = nodesNotInZ[i].rcIndexForOutputMatrices;
                for (int j = 0; j < n; j += 1)
                {
                    int nodeOutj = nodesNotInZ[j].rcIndexForOutputMatrices;
                    c[nodeOuti, nodeOutj] *= sqrtDiagReciprocal[i] * sqrtDiagReciprocal[j];
                }
            }
        }
        //-- MAIN ENTRY
        //-------------------------------------------------------
        public static void ShowDSeparationDiagnostic(string message, int groupNumber, ZenraraEngine sem)
        {
            // Writes the message as a D-separation section of the group's XML output. groupNumber
            // counts from 1, while the outputter's current group counts from 0.
            PXMLPackager3.CXMLPackager3 local_packager = sem.XMLPackager();
            XmlOutputter xo = sem.ce.XmlOutput;
            xo.Xml_SetCurrentGroup(groupNumber - 1);
            var rtnR = local_packager.StartSection(xo.Xml_CurrentGroupNode(), "", Rr.Xr("11980_D-separation"), "same", 11980);
            local_packager.AddLine(rtnR, message, 0);
        }
        //------------------------------------------------------
        private static string StringDescription()
        {
            // Localized header of the description column, shared by the output table and the grid.
            return Rr.Xr("11999_Description");
        }
        //------------------------------------------------------
        public static void CalculatePartialsForTextOutput(ZenraraEngine sem, int groupNumber, string errorMessage)
        {
            //called from engine: calculates sample partial correlations to format as text
            PXMLPackager3.CXMLPackager3 local_packager = sem.XMLPackager();
            // Relies on ObservedNodes and ZSubsetsWithSeparatedPairs from an earlier
            // MakeDSeparationLists call, and remaps each observed node to this group's matrix
            // before any sweep.
            XmlOutputter xo = sem.ce.XmlOutput;
            // The data file's case count for this group; it feeds every t and p in the table.
            int sampleSize = sem.DataFileNCases(groupNumber);
            xo.Xml_SetCurrentGroup(groupNumber - 1);
            // An error message gets its own section. Only the no-d-separated-pairs message lets
            // execution go on, and even then no table is built because errorMessage is still not
            // empty.
            if (!string.IsNullOrEmpty(errorMessage))
            {
                var rtnR = local_packager.StartSection(xo.Xml_CurrentGroupNode(), "", Rr.Xr("11980_D-separation"), "same", 11980);
                local_packager.AddLine(rtnR, errorMessage, 0);
                if (errorMessage != StringThereAreNoDSeparated())
                {
                    return;   //non-fatal error
                }
            }
            double[,] correlations = null;
            sem.GetEstimates(ZenraraEngine.TMatrixID.zenrara_DIC,
                             ref correlations, groupNumber);
            // Converted in place; the later sweeps work on copies of this correlation matrix.
            ConvertCovariancesToCorrelations(correlations);

            //--find the r and c indices on the correlation matrix for the every ObservedNodes
            int n = correlations.GetLength(0);
            string[] rownames = new string[n];
            sem.RowNames(ZenraraEngine.TMatrixID.zenrara_DIC,
                         ref rownames, groupNumber);
            // Names are compared ignoring case. rc counts from 1 and is stored less one, and a
            // node with no matching row keeps -1.
            foreach (GraphNode node in ObservedNodes)
            {
                node.rcIndexForOutputMatrices = -1;
                for (int rc = 1; rc <= correlations.GetLength(0); rc += 1)
                {
                    if (rownames[rc - 1].ToLower() == node.variable.NameOrCaption.ToLower())
                    {
                        node.rcIndexForOutputMatrices = rc - 1;
                        break;
                    }
                }
            }

            //--don't do this next if it is just there to store the values (the value string is empty)
            if (string.IsNullOrEmpty(errorMessage))
            {
                System.Xml.XmlElement rtnR = null;
                System.Xml.XmlElement tableHeadNode = null;
                System.Xml.XmlElement rowHeadNode = null;
                // Four columns (description, r, t and p), matching the header row built next.
                tableHeadNode = local_packager.StartTableH(xo.Xml_CurrentGroupNode(), ref rtnR, ref tableHeadNode, ref rowHeadNode, 4, Rr.Xr("11980_D-separation"), "same", 11980);  //v2 Centered Table Default
                xo.Xml_SetAttribute(rtnR, "ntype", "dseparation");
                System.Xml.XmlElement newr = local_packager.StartRow(rowHeadNode, "");   //header
                local_packager.SprintLeftClassColumnHeader(newr, StringDescription(), 0, "B1");
                local_packager.SprintClassColumnHeader(newr, Rr.NoTranslate("r"), 0, "B2");
                local_packager.SprintClassColumnHeader(newr, Rr.NoTranslate("t"), 0, "B2");
                local_packager.SprintClassColumnHeader(newr, Rr.NoTranslate("p"), 0, "B2");

                DebugWriteLine("======================================================================");
                DebugWriteLine("This is group number " + groupNumber);
                DebugWriteLine("Sample partials that are predicted to be zero");

                // With showInOutput true, each stored pair adds one row of r, t and p under
                // tableHeadNode.
                DoForEachSubsetFindPredictedPartials(true, xo, local_packager, tableHeadNode, correlations, sampleSize);   //rows go into the table body
            }
            // When the flag file exists, the model-implied matrix is checked as well. The partials
            // it gives near zero should be exactly the pairs the graph predicts, and the result
            // goes to the trace listeners.
            if (IsExtraLogOutput())
            {
                bool OK = true;
                try
                {
                    // If the zenrara_ic matrix cannot be fetched, the check is simply skipped.
                    sem.GetEstimates(ZenraraEngine.TMatrixID.zenrara_ic,
                                     ref correlations, groupNumber);
                }
                catch (Exception e)
                {
                    OK = false;
                }
                if (OK)
                {
                    ConvertCovariancesToCorrelations(correlations);
                    DebugWriteLine("----------------------------------------------------------------------");
                    DebugWriteLine("Implied partials that are less than threshold");
                    DoForEachSubsetFindAllPartials(xo, local_packager, null, "Implied covariances", correlations, sampleSize);
                }
            }
        }
        //------------------------------------------------------
        private static bool IsExtraLogOutput()
        {
            // Whether the flag file exists in the application data folder is the whole switch; its
            // contents are not read.
            return System.IO.File.Exists(Su.GetAppDataPath() + "ExtraLogOutput.flag");
        }
        //------------------------------------------------------
        private static string DataFileName(ZenraraEngine sem)
        {
            // Only the file name is kept; the other out arguments just satisfy GetDataFile's
            // signature. The data file is requested for group 1.
            MiscZenraraTypes.CDatabaseFormat dataFileType = default(MiscZenraraTypes.CDatabaseFormat);
            string fileName = "";
            string Delimiter = "";
            string charOut = "";
            object Variables = null;
            sem.GetDataFile(1, ref dataFileType, ref fileName, ref Delimiter, ref charOut, ref Variables);
            return fileName;
        }
        //------------------------------------------------------
        public static string CalculateAndStorePartials(ZenraraEngine sem, int groupNumber, string errorMessage)
        {
            //called from wee: calculates sample partial correlations and stores them in the graph nodes' rc fields
            int sampleSize = sem.DataFileNCases(groupNumber);
            // Stored first, before any early return, so the grid properties can read this group's
            // case count later.
            SampleSizeForDSeparation = sampleSize;
            // An error passed in by the caller is returned unchanged and nothing is computed.
            if (!string.IsNullOrEmpty(errorMessage))
            {
                return errorMessage;
            }
            double[,] correlations = null;
            try
            {
                sem.GetEstimates(ZenraraEngine.TMatrixID.zenrara_DIC,
                                 ref correlations, groupNumber);
            }
            catch (Exception e)
            {
                // A message with either tested prefix reports missing observations and becomes the
                // localized missing-values message naming the data file. Any other failure message
                // is returned as it is.
                if (e.Message.StartsWith("欠損している") || e.Message.StartsWith("In order to analyse data with missing observations"))
                {
                    return Rr.XrMacro("12127_The file %1 contains missing values.", DataFileName(sem));
                }
                return e.Message;
            }
            ConvertCovariancesToCorrelations(correlations);

            //--find the r and c indices on the correlation matrix for the observed nodes
            int n = correlations.GetLength(0);
            string[] rownames = new string[n];
            sem.RowNames(ZenraraEngine.TMatrixID.zenrara_DIC,
                         ref rownames, groupNumber);

            //--some names in the model may not be in the matrix
            if (n < ObservedNodes.Count)
            {
                // The returned text lists, one per indented line, each observed node whose name
                // matches no matrix row; no partials are stored in this case.
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(Rr.Xr("12128_Sample partial correlations are not displayed because the following variables are not in the dataset."));  //title
                sb.AppendLine();            //blank line
                foreach (GraphNode node in ObservedNodes)
                {
                    bool found = false;
                    for (int i = 0; i < n; i += 1)
                    {
                        if (node.variable.NameOrCaption.ToLower() == rownames[i].ToLower())
                        {
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        //-- list variables that are in the model but not in the data (these won't be displayed)
                        sb.AppendLine("        " + node.variable.NameOrCaption);
                    }
                }
                return sb.ToString();   //wee will display this message - the return value
            }

            //--find the r and c indices on the correlation matrix for the every ObservedNodes
            foreach (GraphNode node in ObservedNodes)
            {
                // Same case-insensitive lookup as in CalculatePartialsForTextOutput, giving each
                // observed node its matrix row or -1.
                node.rcIndexForOutputMatrices = -1;
                for (int rc = 1; rc <= correlations.GetLength(0); rc += 1)
                {
                    if (rownames[rc - 1].ToLower() == node.variable.NameOrCaption.ToLower())
                    {
                        node.rcIndexForOutputMatrices = rc - 1;
                        break;
                    }
                }
            }
            //--store the partials for all d-separated pairs
            DoForEachSubsetFindPredictedPartialsStoreOnly(correlations, sampleSize);

            //--empty for everything is OK
            return "";
        }
        //------------------------------------------------------
        private static void DebugWriteLine(string s)
        {
        }
        //-------------------------------------------------------
        public static void DoForEachSubsetFindPredictedPartials(bool showInOutput, XmlOutputter xo, PXMLPackager3.CXMLPackager3 packager, System.Xml.XmlElement tableHeadNode, double[,] correlations, int sampleSize)
        {
            // Public entry that computes, stores and, when showInOutput is true, writes the
            // partials of every stored pair.
            DoForEachZSubset(showInOutput, xo, packager, tableHeadNode, correlations, sampleSize);
        }
        //------------------------------------------------------
        public static void DoForEachSubsetFindPredictedPartialsStoreOnly(double[,] correlations, int sampleSize)
        {
            // Computes and stores the partialValue of every stored pair without writing any
            // output.
            ForEachZSubsetCalculatePartialCorrelationsInNotZ(correlations, sampleSize);
        }
        //======================================================
        private static void CreateNodesForModelCovariances()
        {
            // Runs after MakeNodeList, so both covaried variables already have nodes, and before
            // RemoveNodesForUncorrelatedUniqueVariables, which reads the isCorrelated flags set
            // here.
            foreach (PDElement element in Pd.PDElements)
            {
                if ((element.IsCovariance()))   //for each covariance
                {
                    if (!IsParameterFixedAtZero(element.Value1))
                    {
                        PDElement from1 = Pd.PDElements[element.Obj1];
                        PDElement from2 = Pd.PDElements[element.Obj2];
                        GraphNode node1 = GetNodeFromElement(from1, AllNodes);
                        GraphNode node2 = GetNodeFromElement(from2, AllNodes);
                        node1.isCorrelated = true;
                        node2.isCorrelated = true;
                        // The added node is latent and never in Z. Its two children are therefore
                        // joined by a fork that conditioning cannot block, so they are connected
                        // whenever both lie outside Z.
                        GraphNode kluge = new GraphNode(null);
                        kluge.childNodes.Add(node1);
                        kluge.childNodes.Add(node2);
                        node1.parentNodes.Add(kluge);
                        node2.parentNodes.Add(kluge);
                        AllNodes.Add(kluge);
                    }
                }
            }
        }
        //------------------------------------------------------
        private static void RemoveNodesForUncorrelatedUniqueVariables()
        {
            // Walking from the end keeps the indices still to be visited valid as nodes are
            // removed. Covariance nodes carry no element and are never removed here.
            int n = AllNodes.Count;    //this is accumulating, so save the index
            for (int i = n - 1; i >= 0; i += -1)
            {
                GraphNode node = AllNodes[i];
                if (node.variable != null)
                {
                    // An unique variable stays only if a covariance touches it. Because links are
                    // built after this step, a path starting at a dropped node finds no node and
                    // adds no link.
                    if ((node.variable.IsUniqueVariable()))
                    {
                        if (!node.isCorrelated)
                        {
                            AllNodes.Remove(node);
                        }
                    }
                }
            }
        }
        //------------------------------------------------------
        private static bool NameIsAlreadyInUse(string name)
        {
            // Compares ignoring case with element names only. Generated names are not checked;
            // they cannot clash with each other, because each counter only rises during one
            // NameUnnamedVariables pass.
            foreach (GraphNode node in AllNodes)
            {
                if (node.variable != null)
                {
                    if (node.variable.NameOrCaption.ToLower() == name.ToLower())
                    {
                        return true;    //found
                    }
                }
            }
            return false;    //not found
        }
        //------------------------------------------------------
        private static int NextUnobservedVariableName_index = 999;
        /// <summary>
        /// With initialize true it only resets the counter and returns an empty string. Otherwise
        /// it counts up to the first u-number no element uses, so with elements named u1 and u2 the
        /// first call returns u3.
        /// </summary>
        private static string NextUnobservedVariableName(bool initialize)
        {
            string result = "";
            if (initialize)
            {
                NextUnobservedVariableName_index = 0;
            }
            else
            {
                do
                {
                    NextUnobservedVariableName_index += 1;
                    result = "u" + Convert.ToString(NextUnobservedVariableName_index);
                } while (NameIsAlreadyInUse(result))  ;
            }
            return result;
        }
        //------------------------------------------------------
        private static int NextObservedVariableName_index = 999;
        /// <summary>
        /// Same scheme as NextUnobservedVariableName, with a v prefix and its own counter.
        /// </summary>
        private static string NextObservedVariableName(bool initialize)
        {
            string result = "";
            if (initialize)
            {
                NextObservedVariableName_index = 0;
            }
            else
            {
                do
                {
                    NextObservedVariableName_index += 1;
                    result = "v" + Convert.ToString(NextObservedVariableName_index);
                } while (NameIsAlreadyInUse(result));
            }
            return result;
        }
        //------------------------------------------------------
        private static void NameUnnamedVariables()
        {
            // Covariance nodes and unnamed latent variables share the u sequence, unnamed observed
            // variables get v names, and named variables keep their own. Both counters are reset
            // first, so every run numbers from 1 again.
            NextUnobservedVariableName(true);
            NextObservedVariableName(true);
            foreach (GraphNode node in AllNodes)
            {
                var element = node.variable;
                if (element == null)
                {
                    node.alternateVariableName = NextUnobservedVariableName(false);
                }
                else if (element.NameOrCaption.Trim().Length == 0)
                {
                    if (element.IsObservedVariable())
                    {
                        node.alternateVariableName = NextObservedVariableName(false);
                    }
                    else
                    {
                        node.alternateVariableName = NextUnobservedVariableName(false);
                    }
                }
            }
        }

        //------------------------------------------------------
        private static void DAGitty()
        {
            // Copies a text form of the graph to the clipboard. First comes one line per node with
            // its name, 1 for observed or U otherwise, and its centre as @x,y. After a blank line
            // comes one line per node with children, listing the node and then each child.
            StringBuilder export = new StringBuilder();

            //--placing latent nodes - need to use covariances to find the location
            double nodeXA = 0;
            double nodeYA = 0;
            double nodeXB = 0;
            double nodeYB = 0;

            for (int i = 0; i < AllNodes.Count; i += 1)    //for each node, make a dagitty line
            {
                var node = AllNodes[i];
                var isobserved = node.isObserved ? "1" : "U";
                export.Append(node.GetVariableName() + " " + isobserved);
                if (node.variable != null)
                {
                    export.AppendLine(" @" + node.variable.GetCenterX().ToString() + "," + node.variable.GetCenterY().ToString());
                }
                else //--covariances have to be generated on the fly
                {
                    //-- get the coordinates for the two nodes sandwiching the covariance
                    PDElement n1 = node.childNodes[0].variable;  //we know that childNodes[] are the two nodes, name doesn't matter !!
                    PDElement n2 = node.childNodes[1].variable;
                    double centerX = (n1.GetCenterX() + n2.GetCenterX()) * 0.5;
                    double centerY = (n1.GetCenterY() + n2.GetCenterY()) * 0.5;
                    PDElement covar = Pd.FindCovariance(n1, n2);   //covar is in the same format as any other node, so zero is a fine origin
                    // Only the first coordinate pair written back, nodeXA and nodeYA, is used
                    // below.
                    covar. GetValueCoordinatesCovar(0, 0, 0, ref nodeXA, ref nodeYA, ref nodeXB, ref nodeYB);
                    // The node is placed at a 4:1 weighted mean of its two variables' midpoint and
                    // the covariance's coordinate point. A midpoint of (100, 200) and a point of
                    // (150, 250) give (110, 210).
                    double ratioCenter = 4;
                    double ratioCovar = 1;
                    double finalX = (ratioCenter * centerX + ratioCovar * nodeXA) / (ratioCenter + ratioCovar);
                    double finalY = (ratioCenter * centerY + ratioCovar * nodeYA) / (ratioCenter + ratioCovar);
                    export.AppendLine(" @" + finalX.ToString() + "," + finalY.ToString());
                }
            }
            export.AppendLine();   //empty line

            //--make list of who is who's parent
            for (int i = 0; i < AllNodes.Count; i += 1)    //for each node, make a dagitty line
            {
                var node = AllNodes[i];
                if (node.childNodes.Count > 0)
                {
                    export.Append(node.GetVariableName());
                    for (int j = 0; j < node.childNodes.Count; j += 1)
                    {
                        export.Append(" " + node.childNodes[j].GetVariableName());
                    }
                    export.AppendLine();
                }
            }
            try
            {
                // A clipboard failure is caught and ignored, so the export can end with the
                // clipboard unchanged and no message.
                System.Windows.Clipboard.SetText(export.ToString());
            }
            catch (Exception e)
            {
            }  //don't whine here
        }
        //------------------------------------------------------
        private static void MakeFixedUpNodeList()
        {
            ModelIsNonrecursive = false;   //will get set if model is non-recursive
            // Order matters: covariance nodes need the variable nodes, removal needs the
            // isCorrelated flags set by the covariance step, and path links come last so that
            // paths from removed unique variables are skipped.
            AllNodes = MakeNodeList();
            CreateNodesForModelCovariances();
            RemoveNodesForUncorrelatedUniqueVariables();
            NameUnnamedVariables();
            MakeListsOfParentsAndChildren();
        }

        //------------------------------------------------------
        internal static void ExportDAGitty()
        {
            // Rebuilds the graph from the current model on every call before exporting.
            MakeFixedUpNodeList();
            DAGitty();
        }
        //------------------------------------------------------
        internal static string MakeDSeparationLists(bool showDialog)
        {
            // Rebuilds the graph, checks the observed names and searches every subset. When
            // showDialog is true, it also shows either the error text or the grid of separated
            // pairs with sample partials. An empty return means success; otherwise it is the last
            // error message produced.
            MakeFixedUpNodeList();
            ObservedNodes = new List<GraphNode>();
            // Covariance nodes carry no element and so are left out of ObservedNodes.
            foreach (GraphNode node in AllNodes)
            {
                if (node.variable != null)
                {
                    if (node.variable.IsObservedVariable())
                    {
                        ObservedNodes.Add(node);
                    }
                }
            }
            //--Do some checks
            string errorMessageLocal = "";
            foreach (var node in ObservedNodes)
            {
                // An observed variable whose name is blank after trimming stops the analysis,
                // since matrix rows are matched to nodes by name.
                if (string.IsNullOrEmpty(node.variable.NameOrCaption.Trim()))
                {
                    errorMessageLocal = Rr.Xr("12129_An observed variable in the model is unnamed.");
                    if (showDialog)
                    {
                        ShowErrorMessage(errorMessageLocal);
                    }
                    return errorMessageLocal;
                }
            }
            // Each name is compared, ignoring case, with every earlier observed node, so x and X
            // count as duplicates. The first duplicate found ends the check.
            for (int i = 1; i < ObservedNodes.Count; i += 1)
            {
                string name_i = ObservedNodes[i].variable.NameOrCaption.ToLower();
                for (int n = i, j = 0; j < n; j += 1)
                {
                    if (name_i == ObservedNodes[j].variable.NameOrCaption.ToLower())
                    {
                        errorMessageLocal = Module1b.In_group() + Rr.XrMacro("87_There is more than one variable named '%1'.", ObservedNodes[i].variable.NameOrCaption);
                        if (showDialog)
                        {
                            ShowErrorMessage(errorMessageLocal);
                        }
                        return errorMessageLocal;
                    }
                }
            }
            //--
            ZSubsetsWithSeparatedPairs = new List<SubsetThatHasSeparatedPairs>();          //will be accumulated
            // The list is emptied just before this call because the search appends to it subset by
            // subset.
            errorMessageLocal = DoForEachSubsetFindAllDSeparation(ObservedNodes);
            //--
            if (!string.IsNullOrEmpty(errorMessageLocal.Trim()))
            {
                if (showDialog)
                {
                    ShowErrorMessage(errorMessageLocal);
                }
                return errorMessageLocal;
            }
            //--
            if (ZSubsetsWithSeparatedPairs.Count == 0)
            {
                // No stored subset means no Z separates any pair; this is reported as a message
                // rather than as an empty grid.
                errorMessageLocal = StringThereAreNoDSeparated();
                if (showDialog)
                {
                    ShowErrorMessage(errorMessageLocal);
                }
                return errorMessageLocal;
            }
            //--
            if (showDialog)
            {
                DSeparation form = new DSeparation();
                // Row 0 holds the grid, row 1 the splitter and row 2 the message box. This first
                // layout shows the grid alone.
                form.TheGrid.RowDefinitions[0].Height = new GridLength(1, GridUnitType.Star);   //show the data grid
                form.TheGrid.RowDefinitions[1].Height = new GridLength(0);    //hide the splitter
                form.TheGrid.RowDefinitions[2].Height = new GridLength(0);   //hide the bottom text box

                string[] variableNames = new string[ObservedNodes.Count];
                for (int i = 0; i < ObservedNodes.Count; i += 1)
                {
                    variableNames[i] = ObservedNodes[i].variable.NameOrCaption;
                }
                // Sample partials are computed for the current group; any returned text means they
                // are unavailable.
                errorMessageLocal = GetSamplePartialsForOneGroup(ADRAW.gCurrentGroup, variableNames);
                if (!string.IsNullOrEmpty(errorMessageLocal))
                {
                    // Setting every pair to MAGICM99 leaves the r, t and p cells empty, while the
                    // descriptions still list the separated pairs.
                    for (int i = 0; i < ZSubsetsWithSeparatedPairs.Count; i += 1)
                    {
                        for (int j = 0, n2 = ZSubsetsWithSeparatedPairs[i].dSeparatedPairs.Count; j < n2; j += 1)
                        {
                            var debugThis2 = ZSubsetsWithSeparatedPairs[i];
                            var debugThis1 = debugThis2.dSeparatedPairs[j];
                            debugThis1.partialValue = MAGICM99;
                        }
                    }
                    form.TheGrid.RowDefinitions[0].Height = new GridLength(1, GridUnitType.Star);   //show the data grid
                    // The splitter and a 50-unit message box appear under the grid to carry the
                    // error text.
                    form.TheGrid.RowDefinitions[1].Height = new GridLength(3);    //show the splitter
                    form.TheSplitter.Height = 3;
                    form.TheGrid.RowDefinitions[2].Height = new GridLength(50);   //show the bottom text box
                    form.TheTextBox.Text = errorMessageLocal;
                }
                //
                SeparatedPairsFlattened = new List<CSeparatedPairsFlattened>();
                // Pairs are flattened in subset order and then pair order, one grid row each.
                for (int i = 0; i < ZSubsetsWithSeparatedPairs.Count; i += 1)
                {
                    for (int j = 0, n3 = ZSubsetsWithSeparatedPairs[i].dSeparatedPairs.Count; j < n3; j += 1)
                    {
                        var debugThis2 = ZSubsetsWithSeparatedPairs[i];
                        var debugThis1 = debugThis2.dSeparatedPairs[j];
                        SeparatedPairsFlattened.Add(new CSeparatedPairsFlattened(debugThis2, debugThis1));
                    }
                }
                form.theGridView.ItemsSource = SeparatedPairsFlattened;
                form.theGridView.Columns[0].Header = StringDescription();   //subsequent header changes are done directly
                form. Owner =  ADRAW. mf_wpf;   //wee's main window
                form.ShowDialog();
            }

            //
            return errorMessageLocal;
        }
        //------------------------------------------------------
        private static string StringThereAreNoDSeparated()
        {
            // CalculatePartialsForTextOutput compares incoming messages with this exact text to
            // decide whether an error ends it, so both uses must come from here.
            return Rr.Xr("12130_There are no d-separated pairs of variables.");
        }
        //------------------------------------------------------
        private static void ShowErrorMessage(string errorMessage)
        {
            // Opens the preview window as a modal message: the grid and splitter rows get zero
            // height and the text box fills the window.
            DSeparation form = new DSeparation();
            form.TheGrid.RowDefinitions[0].Height = new GridLength(0);   //hide the data grid
            form.TheGrid.RowDefinitions[1].Height = new GridLength(0);   //hide the splitter
            form.TheGrid.RowDefinitions[2].Height = new GridLength(1, GridUnitType.Star);  //show the bottom text box
            form.TheTextBox.Text = errorMessage;
            form.Owner =  ADRAW. mf_wpf; 
            form.ShowDialog();
        }
        //------------------------------------------------------
        public static string GetSamplePartialsForOneGroup(int groupNumber, string[] variableNames)
        {
            // Runs a separate engine with output suppressed and only the zenrara_DIC matrix
            // requested, declares each named variable, and stores partials through
            // CalculateAndStorePartials. Any error text comes back under a heading naming the
            // group; an empty string means success.
            string errorMessageLocal;
            // With data scaling options in use, the message reports a non-numeric variable and no
            // engine is started.
            if (LD.DbfileModuleCommon.global_UseDataScalingOptions)
            {
                errorMessageLocal = Rr.Xr("12132_At least one variable is non-numeric.");
            }
            else
            {
                errorMessageLocal = MODULE2.OkToRunEngine(true, true, true);
                // The engine runs only when OkToRunEngine returns no message; otherwise that
                // message is reported.
                if (string.IsNullOrEmpty(errorMessageLocal))
                {
                    try
                    {
                        MODULE2.OpenZenraraEngine(ref ADRAW.gAE);
                        MODULE2.RunInitializeEx(ADRAW.gAE, "");
                        ADRAW.gAE.NewMethod("suppressoutput");
                        ADRAW.gAE.GenerateDefaultCovariances(false);   //note this is false - explicit covariances
                        ADRAW.gAE.ChiCorrect(0);
                        ADRAW.gAE.Iterations(0);
                        ADRAW.gAE.NeedEstimates(ZenraraEngine.TMatrixID.zenrara_DIC);
                        MODULE2.MakeBeginGroup(ADRAW.gAE, CPublicVariables.dbGraphics.ag[groupNumber]);

                        for (int i = 0; i <= variableNames.GetUpperBound(0); i += 1)
                        {
                            ADRAW.gAE.Var(variableNames[i]);
                        }
                        // Partials are read as group 1, because exactly one group was begun in
                        // this engine.
                        errorMessageLocal = CalculateAndStorePartials(ADRAW.gAE, 1, "");
                    }
                    catch (Exception ex)
                    {
                        errorMessageLocal = ex.Message;
                    }
                    finally
                    {
                        // The engine is closed after success and after failure alike.
                        MODULE2.CloseZenraraEngineIfOpen(ref ADRAW.gAE);
                    }
                }
            }
            //--show the error somewhere
            if (string.IsNullOrEmpty(errorMessageLocal))
            {
                return "";
            }

            //--remove the dreaded [marker]
            errorMessageLocal =  Su. UnmarkAlreadyDisplayed(errorMessageLocal);
            // The group heading, a blank line, then the cleaned engine message.
            return Rr.XrMacro("12131_Sample correlations cannot be computed in the group, %1.", CPublicVariables.dbGraphics.ag[groupNumber].Name) + "\r\n\r\n" + errorMessageLocal;  //wee will display this message - the return value
        }
        //------------------------------------------------------
        private static string GetDSeparationPreview()
        {
            // One line per stored pair, in subset order. DoForEachSubsetFindAllPartials compares
            // its own text with this string, so both must keep the same order and format.
            StringBuilder sb = new StringBuilder();
            foreach (SubsetThatHasSeparatedPairs subs in ZSubsetsWithSeparatedPairs)
            {
                foreach (DSeparatedPair sepPair in subs.dSeparatedPairs)
                {
                    sb.AppendLine(FormatPartialWithoutValue(sepPair.node1, sepPair.node2, subs.zSubset));
                }
            }
            return sb.ToString();
        }
        //------------------------------------------------------
        private static string DoForEachSubsetFindAllDSeparation(List<GraphNode> observedNodes)
        {
            // Visits every subset of the observed nodes except the full set, starting with the
            // empty Z. For each subset it rebuilds inZPlus for all nodes and records the separated
            // pairs. A nonrecursive model or a Cancel click ends the loop with a message; an empty
            // string means the search ran to completion.
            string result = "";
            bool manySubsets = observedNodes.Count > 20;  //20 is 2**20=1M subsets
            CProgress progressWindow = new CProgress();
            progressWindow.TheProgressBar.Minimum = 0;
            if (manySubsets)
            {
                progressWindow.TheProgressBar.IsIndeterminate = true;
                progressWindow.TheProgressBar.Maximum = 100;
            }
            else
            {
                progressWindow.TheProgressBar.IsIndeterminate = false;
                // A maximum of 2^n matches the 2^n − 1 subsets processed; for example, 3 observed
                // nodes give a maximum of 8 and 7 steps.
                progressWindow.TheProgressBar.Maximum = Math.Pow(2, observedNodes.Count);
            }
            progressWindow.TheProgressBar.Value = 0;
            progressWindow.Owner = ADRAW.mf_wpf;
            progressWindow.Show();
            foreach (GraphNode node in observedNodes)                   //init Z to all inZ
            {
                node.inZ = true;
            }
            int n = 0;
            while (true)
            {
                // Item1 is Z and Item2 the nodes outside Z, so the local named zSubset holds the
                // nodes outside Z and nodesNotInZ holds Z. Because all flags start true, the first
                // call wraps them to an empty Z.
                var item1 = NextSubset(observedNodes);
                foreach (GraphNode node in AllNodes)                    //init ZPlus to inZ
                {
                    node.inZPlus = node.inZ;
                }
                foreach (GraphNode node in AllNodes)                  //find all the ZPlus's (a separate operation)
                {
                    MarkIfInZPlus(1, node);    //node is currentNode
                    // With Z empty on the first pass, no node is inZPlus, so every chain of
                    // children is walked and any directed cycle is found before a subset is
                    // recorded.
                    if (ModelIsNonrecursive)
                    {
                        result = Rr.Xr("12133_The model is nonrecursive. A d-separation analysis will not be performed.");    //The model is nonrecursive
                        progressWindow.Close();
                        return result;
                    }
                }
                var nodesNotInZ = item1.Item1;
                var zSubset = item1.Item2;
                // The list of nodes outside Z is empty only when every observed node is in Z. That
                // is the counter's last value, and it is not analysed.
                if (zSubset.Count == 0)
                {
                    break;
                }
                n += 1;
                if (!manySubsets)
                {
                    progressWindow.TheProgressBar.Value = n;
                }
                // Pending window messages are pumped between subsets before CancelClicked is read.
                System.Windows.Forms.Application.DoEvents();
                if (progressWindow.CancelClicked)
                {
                    result = Rr.Xr("12134_The d-separation analysis was cancelled.");
                    break;
                }
                ShowSubset(observedNodes, zSubset);
                // Passed as Z and then the nodes outside Z, matching the parameter order of
                // MarkConnectedNodesForZSubset.
                MarkConnectedNodesForZSubset(observedNodes, nodesNotInZ, zSubset);
            }
            progressWindow.Close();
            return result;
        }
        //------------------------------------------------------
        private static void DoForEachSubsetFindAllPartials(XmlOutputter xo, PXMLPackager3.CXMLPackager3 packager, System.Xml.XmlElement tableHeadNode, string descriptionOfCorrelations, double[,] correlations, int sampleSize)
        {
            // Checks the graph search against a matrix. It walks the same subsets in the same
            // order and collects each pair whose partial is below 1e-8 in absolute value. It then
            // traces whether that text equals GetDSeparationPreview, with the largest value
            // treated as zero and the smallest treated as nonzero.
            foreach (GraphNode node in ObservedNodes)                //init Z to all inZ
            {
                node.inZ = true;
            }
            StringBuilder sb = new StringBuilder();
            int n = 0;
            // These start values sit near the limits of double. If no partial falls on one side,
            // that extreme is what the trace reports.
            double largestBelowThreshold = -1.79E+308;
            double smallestAboveThreshold = 1.79E+308;
            while (true)
            {
                // As in the search, Item1 is Z and Item2 the nodes outside Z, and they are passed
                // on in that order.
                var item1 = NextSubset(ObservedNodes);
                var nodesNotInZ = item1.Item1;
                var zSubset = item1.Item2;
                if (zSubset.Count == 0)
                {
                    break;
                }
                n += 1;
                FindAllPartialsForSubset(sb, xo, packager, tableHeadNode, correlations, nodesNotInZ, zSubset, sampleSize, ref largestBelowThreshold, ref smallestAboveThreshold);
            }
            string dSeparationPreview = GetDSeparationPreview();
            System.Diagnostics.Trace.WriteLine(Su.TimeStamp());
            System.Diagnostics.Trace.WriteLine("D-separated variables according to the DAG" + Microsoft.VisualBasic.Constants.vbCrLf + Microsoft.VisualBasic.Constants.vbCrLf + dSeparationPreview);
            System.Diagnostics.Trace.WriteLine("Implied correlations and partial correlations that are nearly zero" + Microsoft.VisualBasic.Constants.vbCrLf + Microsoft.VisualBasic.Constants.vbCrLf + sb.ToString());
            StringBuilder info = new StringBuilder();
            // Exact equality requires the same pairs in the same subset and pair order. Both sides
            // list each pair as the later node then the earlier node of the list of nodes outside
            // Z.
            if (sb.ToString() == dSeparationPreview)
            {
                info.AppendLine("Testing for match: SUCCESS");
            }
            else
            {
                info.AppendLine("Testing for match: FAILURE");
            }
            info.AppendLine("Largest absolute partial r classified as zero = " + largestBelowThreshold.ToString("e0"));
            info.AppendLine("Smallest absolute partial r classified as nonzero = " + smallestAboveThreshold.ToString("e0"));
            info.AppendLine(Su.TimeStamp());
            System.Diagnostics.Trace.WriteLine(info.ToString());
        }
        //-------------------------------------------------------
        private static void FindAllPartialsForSubset(StringBuilder sb, XmlOutputter xo, PXMLPackager3.CXMLPackager3 packager, System.Xml.XmlElement tableHeadNode, double[,] correlations, List<GraphNode> zSubset, List<GraphNode> notZSubset, int sampleSize, ref double largestBelowThreshold, ref double smallestAboveThreshold)
        {
            // Sweeps a copy of the matrix on Z and scales the rest to partials. It then classifies
            // each pair of nodes outside Z by the 1e-8 threshold, updating the running extremes
            // passed by reference.
            int n = correlations.GetLength(0);
            double[,] corr = MatrixCopy(correlations, n, n);
            foreach (GraphNode inZ in zSubset)
            {
                Sweep(corr, inZ.rcIndexForOutputMatrices);
            }
            CalculatePartialCorrelationsInNotZ(corr, notZSubset);
            int numberBelowThreshold = 0;
            // Pairs are visited as later index ii against earlier j, the order
            // MarkConnectedNodesForZSubset uses, so matching text comes out in matching order.
            for (int ii = 1; ii < notZSubset.Count; ii += 1)
            {
                int i = notZSubset[ii].rcIndexForOutputMatrices;
                for (int j = 0; j < ii; j += 1)
                {
                    int nodeOutj = notZSubset[j].rcIndexForOutputMatrices;
                    double partial = corr[i, nodeOutj];
                    double p = Math.Abs(partial);
                    // Below 1e-8 a partial counts as zero and its pair is appended to sb; larger
                    // partials only update smallestAboveThreshold.
                    if (p < 0.00000001)
                    {
                        //-- collect minimum and maximum for the info message box
                        if (p > largestBelowThreshold)
                        {
                            largestBelowThreshold = p;
                        }
                        //-- output
                        numberBelowThreshold += 1;
                        if (numberBelowThreshold == 1)
                        {
                            DebugWriteLine("");
                        }
                        ShowPartialWithValue(false, xo, packager, tableHeadNode, partial, notZSubset[ii], notZSubset[j], zSubset, sampleSize);
                        sb.AppendLine(FormatPartialWithoutValue(notZSubset[ii], notZSubset[j], zSubset));
                    }
                    else
                    {
                        //-- collect minimum and maximum for the info message box
                        if (p < smallestAboveThreshold)
                        {
                            smallestAboveThreshold = p;
                        }
                    }
                }
            }
        }
        //------------------------------------------------------
        private static void ShowPartialWithValue(bool showInOutput, XmlOutputter xo, PXMLPackager3.CXMLPackager3 packager, System.Xml.XmlElement tableHeadNode, double value, GraphNode node1, GraphNode node2, List<GraphNode> zSubset, int sampleSize)
        {
            // Appends a row of description, r, t and p only when showInOutput is true and a table
            // exists. A t equal to RTooBigMagic prints as an empty cell, while p is still printed,
            // as 1 in that case.
            DebugWriteLine(string.Format("{0:N16}", value) + " " + FormatPartialWithoutValue(node1, node2, zSubset));
            if (showInOutput)
            {
                if (tableHeadNode != null)
                {
                    System.Xml.XmlElement rtnR = packager.StartRow(tableHeadNode, "");
                    packager.SprintLeftClass(rtnR, FormatPartialWithoutValue(node1, node2, zSubset), 11982, "B3");  //string
                    packager.FPrint(rtnR, value, 11983);
                    double tR = GetTransformedR(value, sampleSize, zSubset.Count);
                    if (tR == RTooBigMagic)
                    {
                        packager.Sprint(rtnR, "", 0);   //shouldn't happen very often
                    }
                    else
                    {
                        packager.FPrint(rtnR, tR, 11984);
                    }
                    packager.FPrint(rtnR, GetPFromTransformedR(value, sampleSize, zSubset.Count), 11985);
                }
            }
        }
        //------------------------------------------------------
        private static double TwoTailedStudent(double df, double x)
        {
            // The negative absolute value makes the CDF give the lower tail, and doubling it gives
            // the two-tailed p. For t = 2.156 with 47 degrees of freedom this is about 0.036.
            double t = x < 0 ? x : -x;
            return 2 * MathNet.Numerics.Distributions.StudentT.CDF(0, 1, df, t);
        }
        //-------------------------------------------------------
        private const double MAGICM99 = -99; //magic number to initialize partial correlations that were not computed
        /// <summary>
        /// TFromR returns this when |r| exceeds 0.999999. Callers test for it by equality to blank
        /// the t cell and to set p to 1.
        /// </summary>
        private const double RTooBigMagic = 1E+50;  //magic number to be returned instead of 1+-1E-15 etc
        //------------------------------------------------------
        private static double GetTransformedR(double r, int sampleSize, int numberPartialedOut)
        {
            // Returns the t statistic for r, not a transformed correlation; see TFromR.
            return TFromR(r, sampleSize, numberPartialedOut);
        }
        //------------------------------------------------------
        private static double GetPFromTransformedR(double r, int sampleSize, int numberPartialedOut)
        {
            // Two-tailed p for the t statistic that TFromR gives.
            return PFromTFromR(r, sampleSize, numberPartialedOut);
        }
        //------------------------------------------------------
        private static double TFromR(double r, int sampleSize, int numberPartialedOut)  //N = Rows(dataTable1), L = numberPartialedOut
        {
            // Computes t = r·√((N − 2 − L) / (1 − r²)), with L the number of variables partialed
            // out. For r = 0.3, N = 50 and L = 1 this is 0.3·√(47 / 0.91) ≈ 2.156. The integer
            // numerator is divided by a double, so nothing is truncated.
            double resultLocal;
            if (Math.Abs(r) > 0.999999)
            {
                resultLocal = RTooBigMagic;  //some arbitrary magic number
            }
            else
            {
                resultLocal = r * Math.Sqrt((sampleSize - 2 - numberPartialedOut) / (1 - Math.Pow(r, 2)));
            }
            return resultLocal;
        }
        //------------------------------------------------------
        private static double PFromTFromR(double r, int sampleSize, int numberPartialedOut)
        {
            // Degrees of freedom N − 2 − L match the numerator used inside TFromR.
            double t = TFromR(r, sampleSize, numberPartialedOut);
            if (t == RTooBigMagic)
            {
                return 1;   //so wee doesn't report matching errors whenever covars are within ~3e-15 of {-1, 1}
            }
            else
            {
                double df = sampleSize - 2 - numberPartialedOut;
                return TwoTailedStudent(df, t);
            }
        }
        //------------------------------------------------------
        private static string FormatPartialWithoutValue(GraphNode node1, GraphNode node2, List<GraphNode> zSubset)
        {
            // Builds x ⊥ y, followed, when Z is not empty, by | and the Z names joined with
            // commas, as in a ⊥ b | c, d. With an empty Z the text is just a ⊥ b.
            StringBuilder sb = new StringBuilder(node1.variable.NameOrCaption + " ⊥ " + node2.variable.NameOrCaption);
            for (int j = 0; j < zSubset.Count; j += 1)
            {
                if (j == 0)
                {
                    sb.Append(" | ");
                }
                else
                {
                    sb.Append(", ");
                }
                sb.Append(zSubset[j].variable.NameOrCaption);
            }
            return sb.ToString();
        }
        //------------------------------------------------------
        private static double[,] MatrixCopy(double[,] x, int rows, int columns)
        {
            // Copies element by element into a new array, so later sweeps leave the caller's
            // matrix unchanged.
            double[,] result = new double[rows, columns];
            for (int i = 0; i < rows; i += 1)
            {
                for (int j = 0; j < columns; j += 1)
                {
                    result[i, j] = x[i, j];
                }
            }
            return result;
        }
        //------------------------------------------------------
        private static void MarkConnectedNodesForZSubset(List<GraphNode> observedNodes, List<GraphNode> zSubset, List<GraphNode> notZSubset)
        {
            // Builds a symmetric connection table over the nodes outside Z, indexed by
            // indexToNotZ, by tracing routes from each of them. Any pair left unconnected is
            // d-separated given Z. Pairs are taken later index first, and the subset is stored
            // only when at least one pair is found.
            int n = notZSubset.Count; //nodes not in Z: this one is special because we may have to skip some nodes not in Z
            bool[,] connections = new bool[n, n]; //index i to notInZ nodes i and j are not connected
            int[] connectionsCount = new int[n];

            for (int i = 0; i < n; i += 1)
            {
                connectionsCount[i] = 0;
                for (int j = 0; j < n; j += 1)
                {
                    connections[i, j] = false;
                }
            }
            foreach (GraphNode node in notZSubset)                 //init all nodes as not on route
            {
                node.onRoute = ReachedEnum.NotReachedYet;
            }
            foreach (GraphNode node in notZSubset)                 //connect all other nodes to this node
            {
                MarkNodesConnectedToThisNodeForZSubset(node, connections, connectionsCount);
            }
            List<DSeparatedPair> dSeparatedPairsHere = new List<DSeparatedPair>();
            // Only the lower triangle is read, which is enough because MarkPairAsConnected sets
            // both cells together.
            for (int i = 1; i < n; i += 1)                         
            {
                for (int j = 0; j < i; j += 1)
                {
                    if (!connections[i, j])
                    {
                        dSeparatedPairsHere.Add(new DSeparatedPair(notZSubset[i], notZSubset[j]));
                    }
                }
            }

            if (dSeparatedPairsHere.Count > 0)
            {
                SubsetThatHasSeparatedPairs memory = new SubsetThatHasSeparatedPairs(zSubset, notZSubset, dSeparatedPairsHere);
                ZSubsetsWithSeparatedPairs.Add(memory);
            }
        }
        //------------------------------------------------------
        private static void MarkNodesConnectedToThisNodeForZSubset(GraphNode startNode, bool[,] connections, int[] connectionsCount)
        {
            // Once startNode is connected to every other node outside Z, no route can add
            // anything, so tracing is skipped. Earlier start nodes may already have filled its
            // count through the symmetric updates.
            if (IsConnectedToAllOtherNodes(startNode, connections, connectionsCount))
            {
                return;
            }
            // Routes leave the start both ways, up into each parent and down into each child. The
            // start stays marked meanwhile so that no route loops back through it.
            List<GraphNode> route = new List<GraphNode> { startNode };
            startNode.onRoute = ReachedEnum.StartOfRoute;
            try
            {
                foreach (GraphNode upstreamNode in startNode.parentNodes)         //for every parent-of upstream node (if any)
                {
                    MovedUpstream(route, startNode, upstreamNode, startNode, connections, connectionsCount);
                }
                foreach (GraphNode downstreamNode in startNode.childNodes)            //for every child-of downstream node (if any)
                {
                    MovedDownstream(route, startNode, downstreamNode, startNode, connections, connectionsCount);
                }
            }
            finally
            {
                // Restoring NotReachedYet and popping the route keep both consistent for the next
                // start node, even if tracing throws.
                startNode.onRoute = ReachedEnum.NotReachedYet;
                route.RemoveAt(route.Count - 1);
            }
        }
        //------------------------------------------------------
        private static void MarkPairAsConnected(GraphNode startNode, GraphNode endNode, bool[,] connections, int[] connectionsCount)
        {
            // Endpoints must be observed nodes outside Z; reaching a Z node or a latent node
            // connects nothing. A pair already marked is not counted again, so each count equals
            // the number of true cells in its row.
            if (endNode.inZ)
            {
                return;
            }
            if (!endNode.isObserved)
            {
                return;
            }
            if (!connections[startNode.indexToNotZ, endNode.indexToNotZ])
            {
                connections[startNode.indexToNotZ, endNode.indexToNotZ] = true;
                connections[endNode.indexToNotZ, startNode.indexToNotZ] = true;
                connectionsCount[startNode.indexToNotZ] += 1;
                connectionsCount[endNode.indexToNotZ] += 1;
            }
        }
        //------------------------------------------------------
        private static void MovedDownstream(List<GraphNode> route, GraphNode previousNode, GraphNode currentNode, GraphNode startNode, bool[,] connections, int[] connectionsCount)
        {

            // Entered along an arrow into currentNode. A route goes on downward only when
            // currentNode is outside Z. It turns back up into other parents only when currentNode
            // is inZPlus, which is the collider case: a collider opens a route when it or a
            // descendant is in Z.
            if (IsConnectedToAllOtherNodes(startNode, connections, connectionsCount))
            {
                return;
            }
            // The mark keeps every route through here from re-entering this node until the finally
            // block clears it, so only routes without repeated nodes are traced.
            currentNode.onRoute = ReachedEnum.ReachedByMovingDownstream;
            route.Add(currentNode);
            ShowRoute(route);
            bool hasMovedForward = false;
            try
            {
                // Called even when currentNode is in Z; MarkPairAsConnected itself ignores Z and
                // latent nodes.
                MarkPairAsConnected(startNode, currentNode, connections, connectionsCount);
                foreach (GraphNode downstreamNode in currentNode.childNodes)
                {
                    if (downstreamNode.onRoute == ReachedEnum.NotReachedYet)
                    {
                        if (currentNode.inZ)
                        {
                        }
                        else
                        {
                            MovedDownstream(route, currentNode, downstreamNode, startNode, connections, connectionsCount);
                            hasMovedForward = true;
                        }
                    }
                }
                //--special case: too lazy to construct the complete truth table so just resolve it empirically
                if (currentNode.inZPlus)
                {
                    // Here currentNode is a collider between the arriving route and each of its
                    // other parents, and it was found to be in Z or to have a descendant in Z.
                    foreach (GraphNode upstreamNode in currentNode.parentNodes)
                    {
                        if (upstreamNode.onRoute == ReachedEnum.NotReachedYet)
                        {
                            MovedUpstream(route, currentNode, upstreamNode, startNode, connections, connectionsCount);
                            hasMovedForward = true;
                        }
                    }
                }
                else
                {
                }
            }
            finally
            {
                currentNode.onRoute = ReachedEnum.NotReachedYet;
                route.RemoveAt(route.Count - 1);
            }
            if (!hasMovedForward)
            {
            }

        }
        //------------------------------------------------------
        private static void MovedUpstream(List<GraphNode> route, GraphNode previousNode, GraphNode currentNode, GraphNode startNode, bool[,] connections, int[] connectionsCount)
        {
            // Entered against an arrow, from a child, so currentNode cannot be a collider on this
            // route. If it is in Z it blocks as a chain or fork node; otherwise the route may
            // continue to any parent (chain) or child (fork).
            if (IsConnectedToAllOtherNodes(startNode, connections, connectionsCount))
            {
                return;
            }
            currentNode.onRoute = ReachedEnum.ReachedByMovingUpstream;
            route.Add(currentNode);
            ShowRoute(route);
            bool hasMovedForward = false;
            try
            {
                if (currentNode.inZ)  //terminator
                {
                }
                else
                {
                    MarkPairAsConnected(startNode, currentNode, connections, connectionsCount);
                    foreach (GraphNode upstreamNode in currentNode.parentNodes)
                    {
                        if (upstreamNode.onRoute == ReachedEnum.NotReachedYet)
                        {
                            MovedUpstream(route, currentNode, upstreamNode, startNode, connections, connectionsCount);
                            hasMovedForward = true;
                        }
                    }
                    foreach (GraphNode downstreamNode in currentNode.childNodes)
                    {
                        if (downstreamNode.onRoute == ReachedEnum.NotReachedYet)
                        {
                            MovedDownstream(route, currentNode, downstreamNode, startNode, connections, connectionsCount);
                            hasMovedForward = true;
                        }
                    }
                }
            }
            finally
            {
                currentNode.onRoute = ReachedEnum.NotReachedYet;
                route.RemoveAt(route.Count - 1);
            }
            if (!hasMovedForward)
            {
            }
        }
        //------------------------------------------------------
        private static bool IsConnectedToAllOtherNodes(GraphNode startNode, bool[,] connections, int[] connectionsCount)
        {
            // True once startNode's count equals the number of other nodes outside Z; with 4 such
            // nodes that is 3.
            return connectionsCount[startNode.indexToNotZ] == connectionsCount.GetLength(0) - 1;
        }
        //------------------------------------------------------
        private static void ShowRoute(List<GraphNode> route)
        {
            for (int i = 0; i < route.Count; i += 1)
            {
                if (i != 0)
                {
                    switch (route[i].onRoute)
                    {
                        case ReachedEnum.ReachedByMovingDownstream:
                            {
                                break;
                            }
                        case ReachedEnum.ReachedByMovingUpstream:
                            {
                                break;
                            }
                    }
                }
            }
        }
        //------------------------------------------------------
        private static string Indent(int indentLevel)
        {
            // Five spaces per level beyond the first: level 1 gives an empty string and level 3
            // gives ten spaces.
            return new string(' ', 5 * (indentLevel - 1));
        }
        
        //------------------------------------------------------
        private static bool ModelIsNonrecursive = false;
        /// <summary>
        /// Clears every flagDescendants, then descends depth first from currentNode. A node becomes
        /// inZPlus when one of its children already is, so in the end a node is marked when it or a
        /// descendant is in Z. Nodes already marked are skipped.
        /// </summary>
        private static void MarkIfInZPlus(int indentLevel, GraphNode currentNode)
        { 
            if (currentNode.inZPlus)  //if already done
            {
                return;
            }                                           
            foreach (GraphNode node in AllNodes)
            {
                node.flagDescendants = false;
            }
            currentNode.flagDescendants = true;
            MarkIfInZPlus0(indentLevel, currentNode);
            currentNode.flagDescendants = false;
        }
        //--
        private static void MarkIfInZPlus0(int indentLevel, GraphNode currentNode)
        {
            if (currentNode.inZPlus)  //if already done
            {
                return;
            }                                                 
            //=check the children
            foreach (GraphNode child in currentNode.childNodes)
            {
                if (child.flagDescendants) //used to code AND check for previous inZPlus, now catches the situation before that check
                {
                    // A flagged child lies on the current descent, so this link closes a directed
                    // cycle. The flag is recorded and the search goes on;
                    // DoForEachSubsetFindAllDSeparation reports it.
                    ModelIsNonrecursive = true;                                            //no exit found for all children
                }
                else
                {
                    child.flagDescendants = true;
                    MarkIfInZPlus0(indentLevel, child);
                    child.flagDescendants = false;
                    if (child.inZPlus)                                                   //mark as inZPlus if any of the children are inZPlus
                    {
                        // Returning at the first marked child leaves the remaining children
                        // unvisited on this pass.
                        currentNode.inZPlus = true;
                        return;
                    }
                }
            }
        }
        //------------------------------------------------------
        private static void ShowSubset(List<GraphNode> observedNodes, List<GraphNode> nodesNotInZ)
        {
            for (int x = 0; x < observedNodes.Count; x += 1)
            {
                if (observedNodes[x].inZ)
                {
                }
            }
            foreach (GraphNode node in nodesNotInZ)
            {
            }
            foreach (GraphNode node in AllNodes)
            {
                if (node.inZPlus)
                {
                }
            }
        }

        //------------------------------------------------------
        private static Tuple<List<GraphNode>, List<GraphNode>> NextSubset(List<GraphNode> observedNodes)
        {
            // Steps the inZ flags like a binary counter, with observedNodes[0] as the lowest bit:
            // the first false flag is set and all earlier ones are cleared, so flags true, false,
            // true become false, true, true. When all flags are true they wrap to all false, the
            // empty Z.
            bool found = false;
            for (int i = 0; i < observedNodes.Count; i += 1)
            {
                if (!observedNodes[i].inZ)
                {
                    found = true;
                    observedNodes[i].inZ = true;
                    for (int j = 0; j < i; j += 1)
                    {
                        observedNodes[j].inZ = false;
                    }
                    break;
                }
            }
            if (!found)
            {
                for (int i = 0; i < observedNodes.Count; i += 1)
                {
                    observedNodes[i].inZ = false;
                }
            }
            List<GraphNode> nodesNotInZ = new List<GraphNode>();
            List<GraphNode> zSubset = new List<GraphNode>();
            //--set up two index sets
            foreach (GraphNode node in observedNodes)
            {
                if (node.inZ)
                {
                    zSubset.Add(node);   //not used to set up indexing
                }
                else
                {
                    // Nodes outside Z are numbered from 0 in list order; these numbers are the
                    // rows of the connection arrays.
                    node.indexToNotZ = nodesNotInZ.Count;
                    nodesNotInZ.Add(node);
                }
            }
            return new Tuple<List<GraphNode>, List<GraphNode>>(zSubset, nodesNotInZ);
        }
        //------------------------------------------------------
        private static List<GraphNode> MakeNodeList()
        {
            // One node per variable element, in model order; links and covariance nodes are added
            // by later steps.
            List<GraphNode> nodes = new List<GraphNode>();
            foreach (PDElement element in Pd.PDElements)           //create a node for each variable
            {
                if ((element.IsVariable()))
                {
                    nodes.Add(new GraphNode(element));
                }
            }
            return nodes;
        }
        //------------------------------------------------------
        private static List<GraphNode> AllNodes;
        /// <summary>
        /// Each path not fixed at zero adds a link from the node of its Obj1 element to the node of
        /// its Obj2 element. A path whose Obj1 element has no node, such as a dropped unique
        /// variable, adds nothing.
        /// </summary>
        private static void MakeListsOfParentsAndChildren()
        {
            foreach (PDElement element in Pd.PDElements)
            {
                if ((element.IsPath()))      //for each path
                {
                    if (IsParameterFixedAtZero(element.Value1))
                    {
                    }
                    else
                    {
                        PDElement from1 = Pd.PDElements[element.Obj1];
                        PDElement from2 = Pd.PDElements[element.Obj2];
                        GraphNode node1 = GetNodeFromElement(from1, AllNodes);
                        GraphNode node2 = GetNodeFromElement(from2, AllNodes);
                        if (node1 != null)
                        {
                            node1.childNodes.Add(node2);
                            node2.parentNodes.Add(node1);
                        }
                    }
                }
            }
        }
        //------------------------------------------------------
        private static bool IsParameterFixedAtZero(string value)
        {
            // Only a numeric value equal to zero counts as fixed at zero. Labels, empty strings
            // and values that fail to parse give false, so such paths and covariances stay in the
            // graph.
            try
            {
                if (NumericHelper.IsNumeric(value))
                {
                    if (double.Parse(value) == 0)
                    {
                        return true;
                    }
                }
            }
            catch (Exception)
            {
            }
            return false;
        }
        //------------------------------------------------------
        private static GraphNode GetNodeFromElement(PDElement e, List<GraphNode> nodes)
        {
            // Matches by reference, not by name, and returns null when the element has no node in
            // the list.
            foreach (GraphNode gn in nodes)
            {
                if ((object)gn.variable == (object)e)
                {
                    return gn;  //found
                }
            }
            return null; //not found
        }
        //------------------------------------------------------
        private const double kMaxValueOfSquareRootBeforezero = 1E-10;

        /// <summary>
        /// In-place sweep on pivot k: afterwards, the rows and columns other than k hold
        /// covariances adjusted for variable k. For [[1, r], [r, 1]] and k = 0 the result is [[1,
        /// r], [−r, 1 − r²]].
        /// </summary>
        private static void Sweep(double[,] a, int k)  //a = Matrix, k = 0...n-1
        {
            int n = a.GetLength(0);
            double akk = a[k, k];
            if (akk > kMaxValueOfSquareRootBeforezero)   //sweep only if pivot element is large enough
            {
                for (int i = 0; i < n; i += 1)      //divide the pivot row
                {
                    a[k, i] /= akk;
                }
                //find multipliers for all the rows != k
                for (int i = 0; i < n; i += 1)
                {
                    if (i != k)
                    {
                        double aik = a[i, k];
                        for (int j = 0; j < n; j += 1)
                        {
                            a[i, j] -= aik * a[k, j];
                        }
                        a[i, k] = -aik / akk;
                    }
                }
                a[k, k] = 1.0 / akk;
            }
            else      //set out column and out row to zero to remove the variable from the system
            {
                for (int i = 0; i < n; i += 1)
                {
                    a[i, k] = 0;
                    a[k, i] = 0;
                }
            }
        }
        //------------------------------------------------------
        private void DSeparation_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // F1 opens this window's help page and Escape closes it; other keys pass through.
            if (e.Key == Key.F1)
            {
                ClassLibrary1.HelpHelper.ShowByFileName("d-separation-preview-window.html");
                return;
            }
            if (e.Key == Key.Escape)
            {
                Close();
                return;
            }
        }
        //------------------------------------------------------
        private void DSeparation_Loaded(object sender, RoutedEventArgs e)
        {
            // Localizes the controls declared in XAML and sets the window title once the window
            // has loaded.
            Rr.LocalizeControlsOnWindow(this);
            Title =  Rr. Xr("4110_D-separation Preview");
        }
    }

    /// <summary>
    /// The progress window of the d-separation search: a progress bar and a Cancel button that
    /// sets CancelClicked, which the search reads between subsets.
    /// </summary>
    public class CProgress : System.Windows.Window
    {
        /// <summary>
        /// Public so that the search can set the bar's range, mode and value directly.
        /// </summary>
        public ProgressBar TheProgressBar = new ProgressBar { Height = 20, Margin = new Thickness(10) };
        /// <summary>
        /// Set only by the Cancel button; the search reads it after each subset.
        /// </summary>
        public bool CancelClicked;

        public CProgress()
        {
            Title = Rr.Xr("11980_D-separation");
            Width = 320;
            SizeToContent = SizeToContent.Height;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            // IsCancel makes Escape press this button, so Escape also sets CancelClicked.
            Button cancel = new Button { Content = Rr.NoTranslate("Cancel"), Width = 80, Margin = new Thickness(10), IsCancel = true };
            cancel.Click += (sender, e) => CancelClicked = true;
            StackPanel panel = new StackPanel();
            panel.Children.Add(TheProgressBar);
            panel.Children.Add(cancel);
            Content = panel;
        }
    }
}
