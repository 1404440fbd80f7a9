' Hands out one lazily created SettingsManager that resolves the application's folders. The root
' is the app domain's base directory. The save and template folders come from the Path attributes
' of the SaveDir and TemplateDir elements in AppSettings.xml inside that root. An empty save path
' opens the Shell folder dialog, and the chosen folder is written back to the file. The folder
' fields are Shared, so cached values are common to every caller.
Imports System.Xml.Linq
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Public Class SettingsManager

    Private Shared rootDir As String
    Private Shared saveDir As String
    Private Shared templateDir As String
    Private Shared m_instance As SettingsManager

    ''' <summary>
    ''' Private, so instances come only from Instance.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Shared Property Instance() As SettingsManager
        Get
            ' Created on first read and reused on every later read.
            If m_instance Is Nothing Then
                m_instance = New SettingsManager()
            End If
            Return m_instance
        End Get
        Private Set(ByVal value As SettingsManager)
            m_instance = value
        End Set
    End Property

    Public Function GetRootDir() As String
        ' The format strings below append "AppSettings.xml" with no separator, so they rely on
        ' this path ending in one.
        If String.IsNullOrEmpty(rootDir) Then
            rootDir = System.AppDomain.CurrentDomain.BaseDirectory
        End If
        Return rootDir
    End Function

    Public Function GetSaveDir() As String
        Dim path = saveDir

        If String.IsNullOrEmpty(path) Then
            ' The file is reread on each call until SetSaveDir stores a choice. First() throws if
            ' no SaveDir element exists.
            Dim xdoc = XDocument.Load(String.Format("{0}AppSettings.xml", GetRootDir()))
            Dim result = From temp In xdoc.Descendants("SaveDir")
                         Let d = temp.Attribute("Path").Value
                         Select New With {.Path = d}
            ' If the dialog is cancelled, SetSaveDir returns saveDir, which is still empty here,
            ' so the result is Nothing.
            If String.IsNullOrEmpty(result.First().Path) Then
                path = SetSaveDir()
            Else
                path = result.First().Path
            End If
        End If
        Return path
    End Function

    Public Function GetTemplateDir() As String
        Dim path = templateDir

        If String.IsNullOrEmpty(path) Then
            Dim xdoc = XDocument.Load(String.Format("{0}AppSettings.xml", GetRootDir()))
            Dim result = From temp In xdoc.Descendants("TemplateDir")
                         Let d = temp.Attribute("Path").Value
                         Select New With {.Path = d}

            ' An empty Path falls back to the relative name "Templates".
            If String.IsNullOrEmpty(result.First().Path) Then
                path = "Templates"
            Else
                path = result.First().Path
            End If
        End If
        Return path
    End Function


    ''' <summary>
    ''' Sets the name of the SaveDirectory.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SetSaveDir() As String
        ' Returns Nothing when the user cancels.
        Dim newSaveDir = BrowseToFolder("Folder browser", GetRootDir())
        Dim xdoc = XDocument.Load(String.Format("{0}AppSettings.xml", GetRootDir()))

        Dim result = From temp In xdoc.Descendants("SaveDir")
                    Select temp

        Dim firstSaveDir As XElement = result.First()
        ' On cancel the file stays unchanged, and the earlier saveDir is returned.
        If Not String.IsNullOrEmpty(newSaveDir) Then
            saveDir = newSaveDir
            ' Only the first SaveDir element is updated.
            firstSaveDir.Attribute("Path").Value = saveDir
            xdoc.Save(String.Format("{0}AppSettings.xml", GetRootDir()))
        End If


        Return saveDir
    End Function

    ''' <summary>
    ''' Show a browse to folder dialog.
    ''' </summary>
    ''' <param name="title">Dialog box message prompt describing what to pick.</param>
    ''' <param name="rootPath">Root path to show in the dialog, use "" to show all the computer.</param>
    ''' <returns>The selected folder path or null if canceled.</returns>
    Public Function BrowseToFolder(ByVal title As String, ByVal rootPath As String) As String
        ' Late binding keeps the app from requiring the .NET wrapper for the Shell API
        Dim ShellApp As Type = type.GetTypeFromProgID("Shell.Application")
        Dim shell As Object = Activator.CreateInstance(ShellApp)


        ' The arguments are window handle 0, the prompt, options 0 and the root folder. Cancelling
        ' yields Nothing.
        Dim folder As Object = ShellApp.InvokeMember("BrowseForFolder",
System.Reflection.BindingFlags.InvokeMethod, _
Nothing, shell, New Object() {0, title, 0, rootPath})
        If folder Is Nothing Then
            Return Nothing
        End If

        ' Folder.Self gives the FolderItem whose Path holds the full folder path.
        Dim folderItem As Object = folder.GetType().InvokeMember("Self",
             Reflection.BindingFlags.GetProperty, _
             Nothing, folder, Nothing)
        Return TryCast(folderItem.GetType().InvokeMember("Path",
             Reflection.BindingFlags.GetProperty, _
             Nothing, folderItem, Nothing), String)


    End Function
End Class
