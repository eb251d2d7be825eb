''' <summary>
''' When the form loads, it looks up IronPython 2.7's install path in the local machine registry and
''' copies the listed assembly there from the program's folder, replacing any copy already present.
''' Copying is skipped when no install path is found or when source and destination match
''' case-insensitively. Each step is reported in a message box, and a failed copy shows a message
''' instead of stopping the loop.
''' </summary>
Public Class Form1
    Private Sub CopyToPythonDirectories(ByVal sourceDirectory As String)
        Dim InstallPath As String
        Dim filesToCopy() As String = {"zenrara.dll"}
        Dim reg As New ClassLibrary1.CRegSettings()

        reg.SetHKey(ClassLibrary1.CRegSettings.RegSettingsHKey.HKEY_LOCAL_MACHINE)
        ' A missing value returns the "" default, and VB compares a missing key's Nothing as equal
        ' to "", so both cases skip the copy.
        InstallPath = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\IronPython\2.7\InstallPath", "", "")

        If InstallPath <> "" Then
            UpdateZenraraAssemblies(sourceDirectory, InstallPath, filesToCopy)
        End If
    End Sub

    Private Sub UpdateZenraraAssemblies(ByVal sourceDirectory As String, ByVal destinationDirectory As String, ByVal filesToCopy() As String)
        Dim CopyFailed As Boolean, destinationFile As String, info As String
        Dim sourceFile As String

        info = "Source directory = " & sourceDirectory & vbCrLf & "Destination directory = " & destinationDirectory

        ' Lowercasing makes C:\App and c:\app match, so a file is never copied onto itself.
        If sourceDirectory.ToLower() = destinationDirectory.ToLower() Then
            MsgBox("The source and destination directories are the same. No copying will take place." & vbCrLf & vbCrLf & info, MsgBoxStyle.SystemModal)
            Exit Sub
        End If

        MsgBox(info & vbCrLf & vbCrLf & "Number of files to copy = " & filesToCopy.Count, MsgBoxStyle.SystemModal)

        For Each f As String In filesToCopy
            sourceFile = System.IO.Path.Combine(sourceDirectory, f)
            destinationFile = System.IO.Path.Combine(destinationDirectory, f)
            CopyFailed = False

            If Not CopyFailed Then

                Try
                    MsgBox("Source file = " & sourceFile & vbCrLf & "Destination file = " & destinationFile)
                    ' Overwrite is True, so an older assembly at the destination is replaced.
                    System.IO.File.Copy(sourceFile, destinationFile, True)
                Catch ex As Exception
                    MsgBox("Copy failed." & vbCrLf & "Source path = " & sourceFile & vbCrLf & "Destination path = " & destinationFile, MsgBoxStyle.SystemModal)
                End Try
            End If

        Next
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim programFolderPath As String

        programFolderPath = ClassLibrary1.GetPaths.ProgramPath()
        CopyToPythonDirectories(programFolderPath)
    End Sub
End Class
