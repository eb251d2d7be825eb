''' <summary>
''' Does the main program's part in opening the recode editor (see CLocalDataViewEditor): one group
''' whose data file is the given CSV (by default recode-example.csv beside this program), then
''' Form1 is created, initialized, pointed at the group and its raw data file, and shown.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim csvFile As String = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recode-example.csv"))
        Application.EnableVisualStyles()

        Dim dbGraphics As New LD.CDbfile(Nothing, "dbGraphics")
        dbGraphics.ngroups = 1
        dbGraphics.DbNeed(1)
        dbGraphics.X99_GetTableConnectInfoNoPrompt(LD.CDbfile.GetConnectionStringFromExtension(IO.Path.GetExtension(csvFile)), IO.Path.GetFullPath(csvFile), "", dbGraphics.ag(1))
        Dim dbci As LD.CDbci = dbGraphics.ag(1).Dbci

        Dim editor As New DataViewEditor.Form1()
        editor.InitializeDataViewForm()
        editor.InitializeDataView(dbGraphics)
        If editor.SetGroupNumber(1) <> 0 Then Return
        editor.PublicOpenSpecifiedRawDataFile(dbci.Connect, dbci.FileName, dbci.TableName)
        editor.CopyObjectToWindow()
        Application.Run(editor)
    End Sub
End Module
