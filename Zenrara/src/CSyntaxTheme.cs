/*
 * Holds one named colour scheme for the syntax view as plain strings: a default fore and back
 * colour, plus a fore and back pair for each of the six highlight kinds (latent, unique, observed,
 * parameters, matching and comments).
 */
namespace Zenrara
{
    /// <summary>A named set of syntax-view colours, kept in the settings file (CConfig.SyntaxThemes).</summary>
    internal class CSyntaxTheme
    {
        public string Name { get; set; }
        public string DefaultForeColor { get; set; }
        public string DefaultBackColor { get; set; }
        public string LatentForeColor { get; set; }
        public string LatentBackColor { get; set; }
        public string UniqueForeColor { get; set; }
        public string UniqueBackColor { get; set; }
        public string ObservedForeColor { get; set; }
        public string ObservedBackColor { get; set; }
        public string ParametersForeColor { get; set; }
        public string ParametersBackColor { get; set; }
        public string MatchingForeColor { get; set; }
        public string MatchingBackColor { get; set; }
        public string CommentsForeColor { get; set; }
        public string CommentsBackColor { get; set; }

        /// <summary>For the settings file's reader.</summary>
        public CSyntaxTheme()
        {
        }

        /// <summary>
        /// Sets only the name, so every colour property stays null until it is assigned.
        /// </summary>
        public CSyntaxTheme(string name)
        {
            Name = name;
        }

        /// <summary>The themes list shows the name.</summary>
        public override string ToString()
        {
            // Returns null when no name was ever set, as after the parameterless constructor.
            return Name;
        }
    }
}
