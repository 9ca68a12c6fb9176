Imports System.Configuration.Install
Imports System.ComponentModel
''' <summary>
''' Marked RunInstaller(True) so the setup's custom-action runner creates it; its only work is the
''' shared BeforeUninstall handler, which clears the files the launcher placed under common
''' application data.
''' </summary>
<RunInstaller(True)> Public Class Installer1

    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer container only on an explicit Dispose call, not during
        ' finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Walks the folder tree from the top, descending only into levels that exist, deletes known
    ''' file types, and removes a folder only when a wildcard search finds nothing left in it, so
    ''' folders still holding other files survive the uninstall.
    ''' </summary>
    Public Shared Sub Installer1_BeforeUninstall(ByVal sender As Object, _
        ByVal e As System.Configuration.Install.InstallEventArgs) _
        Handles MyBase.BeforeUninstall
        Dim Folder As String
        Dim ApplicationData As String
        ApplicationData = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Folder = Dir(ApplicationData & "\Dorderia", vbDirectory)
        If Folder <> "" Then 'Folder exists
            Dim SubFolder As String
            SubFolder = Dir(ApplicationData & "\Dorderia\APM", vbDirectory)
            If SubFolder <> "" Then 'Folder exists
                Dim UpdateDirectory As String
                UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\Updates", vbDirectory)
                If UpdateDirectory <> "" Then
                    Dim FileName As String
                    FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.enc")
                    ' Dir is restarted with the pattern after each Kill; since the deleted file no
                    ' longer matches, the loop ends once no .enc file remains. The same pattern
                    ' repeats for the other extensions.
                    Do Until FileName = ""
                        Kill(ApplicationData & "\Dorderia\APM\Updates\" & FileName) 'Delete this file
                        FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.enc")
                    Loop
                    FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.txt")
                    Do Until FileName = ""
                        Kill(ApplicationData & "\Dorderia\APM\Updates\" & FileName) 'Delete this file
                        FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.txt")
                    Loop
                    FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.dat")
                    Do Until FileName = ""
                        Kill(ApplicationData & "\Dorderia\APM\Updates\" & FileName) 'Delete this file
                        FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.dat")
                    Loop
                    FileName = Dir(ApplicationData & "\Dorderia\APM\Updates\*.*", vbDirectory)
                    If FileName = "" Then
                        ' UpdateDirectory still holds the bare name returned by the earlier Dir
                        ' call, so this rebuilds the Updates folder path.
                        RmDir(ApplicationData & "\Dorderia\APM\" & UpdateDirectory)
                    End If
                End If
                ' UpdateDirectory is reused as a file name for the executables and text files in
                ' the APM folder, which include the downloaded DeviceSelector.exe.
                UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\*.exe")
                Do Until UpdateDirectory = ""
                    Kill(ApplicationData & "\Dorderia\APM\" & UpdateDirectory) 'Delete this file
                    UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\*.exe")
                Loop
                UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\*.txt")
                Do Until UpdateDirectory = ""
                    Kill(ApplicationData & "\Dorderia\APM\" & UpdateDirectory) 'Delete this file
                    UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\*.txt")
                Loop
                UpdateDirectory = Dir(ApplicationData & "\Dorderia\APM\*.*", vbDirectory)
                If UpdateDirectory = "" Then
                    ' SubFolder holds the bare name from the earlier Dir call, so this rebuilds
                    ' the APM folder path; the top folder itself is left in place.
                    RmDir(ApplicationData & "\Dorderia\" & SubFolder)
                End If
            End If
        End If
    End Sub
End Class
