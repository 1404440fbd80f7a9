Imports SELBETIX.Core

''' <summary>
''' COntains main logic of application to inialize loading form and so on
''' </summary>
''' <remarks></remarks>
Public Class Application
    'Default Language. Here you can change it to your language
    Private ReadOnly Property DefaultLanguageCode() As String
        Get
            ' Culture name in language-region form; it is applied at startup in SetLocalization.
            Return "en-US"
        End Get
    End Property
    Private f_loadingForm As LoadingWindow
    Private f_mainwindow As MainWindow

    ''' <summary>
    ''' Make basic initialization
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Application_Startup(ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs)
        ' Localization is set up first, so the language manager exists before MainWindow is
        ' constructed below.
        SetLocalization()
        InitializeControls()
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_UnhandledException
    End Sub

    Sub AppDomain_UnhandledException()
    End Sub
    ''' <summary>
    ''' Initializes delegate and loadind fomr thread
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeControls()
        Dim thread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ShowLoadingWindow))
        ' WPF needs a single-threaded apartment on any thread that creates windows, so this is set
        ' before Start.
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        ' MainWindow is constructed on this thread while the second thread is running.
        LoadingComponents()
        ' The loading window is closed on its own thread; a window not yet made goes with the thread.
        If f_loadingForm IsNot Nothing Then f_loadingForm.Dispatcher.Invoke(New HideLoadingWindowDelegate(AddressOf HideLoadingWindow), f_loadingForm)
        thread.Abort()
        ViewMainWindow()
    End Sub

    Sub Empty()
    End Sub

    ''' <summary>
    ''' Allows showing main window
    ''' </summary>
    ''' <remarks></remarks>
    Sub ViewMainWindow()
        ' ShowDialog runs only if the application has a main window and LoadingComponents built
        ' one; it blocks until that window closes.
        If MainWindow IsNot Nothing Then
            If f_mainwindow IsNot Nothing Then
                f_mainwindow.ShowDialog()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Allows show loading window
    ''' </summary>
    ''' <remarks></remarks>
    Sub ShowLoadingWindow()
        f_loadingForm = New LoadingWindow()
        f_loadingForm.ShowDialog()
    End Sub
    ' The delegate
    Private Delegate Sub HideLoadingWindowDelegate(ByVal loadingFormVal As LoadingWindow)

    ''' <summary>
    ''' Allows close loading window
    ''' </summary>
    ''' <param name="loadingFormVal">INput parameter is loading window</param>
    ''' <remarks></remarks>
    Sub HideLoadingWindow(ByVal loadingFormVal As LoadingWindow)
        ' A null window is ignored.
        If loadingFormVal Is Nothing Then Exit Sub

        loadingFormVal.Close()
    End Sub
    ''' <summary>
    ''' Initialize main window
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadingComponents()
        f_mainwindow = New MainWindow()
    End Sub

    Private Sub SetLocalization()
        ' Combining with an empty string returns the base directory itself, so language files are
        ' looked up next to the executable.
        Dim langFileLocation As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "")
        MessageHelper.LanguageManager = New Dralarel.Wpf.Localization.LanguageManager(Me.Resources, New SELBETIX.Template.LocalizationResources.Default.LocalizationResDict(), langFileLocation)
        ' The code is set only after the manager exists; changing DefaultLanguageCode changes the
        ' startup language.
        MessageHelper.LanguageManager.CurrentLanguageCode = DefaultLanguageCode
    End Sub
End Class
