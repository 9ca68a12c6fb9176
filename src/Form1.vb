''' <summary>
''' Acts as a launcher: on load it makes sure the folder tree under common application data exists,
''' then either starts the stored DeviceSelector.exe or first downloads a fresh copy. A registry
''' value read with GetSetting carries state between runs: when it is missing or "Enabled" the
''' program is fetched again, and after a good write it becomes "Disabled". Every path ends the
''' process with End.
''' </summary>
Public Class Form1
    Public Shared ApmUpdateLocation As String = "http://www.apm-updates.example/apm/Downloads/"
    Public Shared CommonPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Public Shared StartupPath As String = System.Windows.Forms.Application.StartupPath
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Folder As String
        'Ensure  directory exists
        Folder = Dir(CommonPath & "\Dorderia", vbDirectory)
        ' Dir with vbDirectory returns an empty string when the folder is absent, so each level is
        ' created only if missing, parent first.
        If Folder = "" Then MkDir(CommonPath & "\Dorderia")
        Folder = Dir(CommonPath & "\Dorderia\APM", vbDirectory)
        If Folder = "" Then MkDir(CommonPath & "\Dorderia\APM")
        'Ensure  directory exists
        System.IO.Directory.SetCurrentDirectory(CommonPath & "\Dorderia\APM")
        Folder = Dir(CommonPath & "\Dorderia\APM\Updates", vbDirectory)
        If Folder = "" Then MkDir(CommonPath & "\Dorderia\APM\Updates")
        'Once an update has succeeded, run the existing program instead of downloading it again
        If GetSetting("DeviceSelector", "Program", "Update", "Enabled") = "Enabled" Then
        Else
            Folder = Dir(CommonPath & "\Dorderia\APM\DeviceSelector.exe")
            If Folder <> "" Then
                Shell(CommonPath & "\Dorderia\APM\DeviceSelector.exe", AppWinStyle.NormalFocus) 'Ignore this update but just go ahead and run the program
                End
            End If
            ' Shows the form and pumps messages so the window is painted before the blocking
            ' download starts.
            Me.Show()
            My.Application.DoEvents()
        End If
        Dim myWebClient As System.Net.WebClient = New System.Net.WebClient()
        Try
            Dim FileToGet() As Byte = myWebClient.DownloadData(ApmUpdateLocation & "DeviceSelector.exe")
            ' Saves the bytes only if they begin with "MZ" (77, 90), the signature of a Windows
            ' executable, so an error or block page is not written out as the program.
            If FileToGet(0) = 77 And FileToGet(1) = 90 Then
                My.Computer.FileSystem.WriteAllBytes(CommonPath & "\Dorderia\APM\DeviceSelector.exe", FileToGet, False)
                SaveSetting("DeviceSelector", "Program", "Update", "Disabled")
            Else
                MsgBox("Downloaded file either corrupt or been blocked by a firewall", MsgBoxStyle.Critical, "APM Download Error")
                End
            End If
        Catch ex As Exception
            MsgBox("Error accessing Update Web Site - " & vbCr & ex.Message, MsgBoxStyle.Critical, "APM Configurator Error")
            End
        End Try
        Folder = Dir(CommonPath & "\Dorderia\APM\DeviceSelector.exe")
        If Folder <> "" Then
            Shell(CommonPath & "\Dorderia\APM\DeviceSelector.exe", AppWinStyle.NormalFocus)
            End
        End If
        MsgBox("Error downloading DeviceSelector program", MsgBoxStyle.Critical, "APM Configurator Error")
        End
    End Sub
End Class
