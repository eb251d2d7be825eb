// Stand-in for the ActiproSoftware WinForms SyntaxEditor (used by 005's script editor): languages and the
// .NET reference resolver. Languages do no colouring or parsing here; they carry their key, their
// auto-replace entries and the member-list filter event. The resolver only checks that a reference loads.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace ActiproSoftware.SyntaxEditor
{
    public class SyntaxLanguage
    {
        public SyntaxLanguage(string key)
        {
            Key = key;
        }

        public string Key { get; }
        public AutoReplaceEntryCollection AutoReplace { get; } = new AutoReplaceEntryCollection();

        public event EventHandler<IntelliPromptMemberListPreFilterEventArgs> SyntaxEditorIntelliPromptMemberListPreFilter;

        /// <summary>The language and the languages it contains (none here).</summary>
        public static List<SyntaxLanguage> GetLanguageCollection(SyntaxLanguage language)
        {
            return new List<SyntaxLanguage> { language };
        }

        internal void RaiseMemberListPreFilter(object sender, IntelliPromptMemberListPreFilterEventArgs e)
        {
            SyntaxEditorIntelliPromptMemberListPreFilter?.Invoke(sender, e);
        }
    }

    public class AutoReplaceEntry
    {
        public AutoReplaceEntry(string text, string replaceWith)
        {
            Text = text;
            ReplaceWith = replaceWith;
        }

        public string Text { get; }
        public string ReplaceWith { get; }
    }

    public class AutoReplaceEntryCollection : List<AutoReplaceEntry>
    {
    }

    /// <summary>Background parsing is not rebuilt; starting it does nothing.</summary>
    public static class SemanticParserService
    {
        public static void Start()
        {
        }
    }
}

namespace ActiproSoftware.SyntaxEditor.Addons.CSharp
{
    public class CSharpSyntaxLanguage : SyntaxLanguage
    {
        public CSharpSyntaxLanguage() : base("C#")
        {
        }
    }
}

namespace ActiproSoftware.SyntaxEditor.Addons.VB
{
    public class VBSyntaxLanguage : SyntaxLanguage
    {
        public VBSyntaxLanguage() : base("VB")
        {
        }
    }
}

namespace ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom
{
    public static class AssemblyCodeRepository
    {
        public static bool UseReflectionOnlyLoad { get; set; }
    }

    /// <summary>Collects the assemblies that member completion would read; each must load (else it throws).</summary>
    public class DotNetProjectResolver
    {
        public string CachePath { get; set; }
        private readonly List<string> references = new List<string>();

        public bool AddExternalReferenceForMSCorLib()
        {
            references.Add(typeof(object).Assembly.Location);
            return true;
        }

        public bool AddExternalReferenceForSystemAssembly(string name)
        {
#pragma warning disable 618
            Assembly assembly = Assembly.LoadWithPartialName(name);
#pragma warning restore 618
            if (assembly == null) return false;
            references.Add(assembly.Location);
            return true;
        }

        public bool AddExternalReference(string fileName)
        {
            AssemblyName.GetAssemblyName(fileName);
            references.Add(fileName);
            return true;
        }
    }
}
