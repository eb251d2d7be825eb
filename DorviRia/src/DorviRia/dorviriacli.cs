namespace DorviRia
{
    /// <summary>
    /// The file manager as a program of its own (the main program starts dorviriacli.exe):
    /// dorviriacli.exe [folder].
    /// </summary>
    static class dorviriacli
    {
        [System.STAThread]
        static void Main(string[] args)
        {
            if (args.Length > 0)
            {
                ClassLibrary1.CPDViewerPath.SetValue(System.IO.Path.GetFullPath(args[0]));
            }
            new FileManager();
        }
    }
}
