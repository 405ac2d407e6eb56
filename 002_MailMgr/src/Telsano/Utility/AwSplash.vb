Namespace Telsano.Utility
''' <summary>
''' Class for Splash Screen control.
''' </summary>
Public Class AwSplash

    ''' <summary>
    ''' Splash screen control.
    ''' </summary>
    Private _splashScreen As Form

    ''' <summary>
    ''' A flag for the splash screen has been request to close or not.
    ''' </summary>
    Private _requestedToEnd As Boolean = False

    ''' <summary>
    ''' Begin to display the splash screen.
    ''' </summary>
    ''' <param name="splashScreen">the splash screen control.</param>
    Public Sub BeginSplash(ByVal splashScreen As Form)
        ' BeginSplash returns at once, because showing the form and waiting both run on a new
        ' thread.
        _splashScreen = splashScreen
        Dim thread As New Threading.Thread(AddressOf Me.splash_Thread)
        thread.Start()
    End Sub

    ''' <summary>
    ''' End the splash screen.
    ''' Close the splash screen as soon as possible.
    ''' </summary>
    Public Sub EndSplash()
        _requestedToEnd = True
    End Sub

    ''' <summary>
    ''' Thread to hold the splash screen.
    ''' </summary>
    Private Sub splash_Thread()
        _splashScreen.Show()
        _splashScreen.Update()
        'Show the splash screen at least 1 sec.
        Dim s1 As Long = Date.Now.Ticks
        ' Exits only after EndSplash has been called and more than 10,000,000 ticks have passed,
        ' which is one second at 100 ns per tick. It polls every 10 ms.
        Do
            Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Loop Until _requestedToEnd AndAlso TimeSpan.TicksPerSecond < Date.Now.Ticks - s1
        _splashScreen.Hide()
        _splashScreen.Close()
    End Sub
End Class
End Namespace
