using System.Runtime.CompilerServices;

// The tools' tests call the internal classes of the specification search, Write a Program and the Bayes tools.
[assembly: InternalsVisibleTo("ZenraraGraphicsCLI.Tests")]
[assembly: InternalsVisibleTo("BayesTools.Tests")]
