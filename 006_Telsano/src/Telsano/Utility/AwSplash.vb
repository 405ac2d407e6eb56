' Shows a splash form on its own thread, which pumps messages until EndSplash has been called and
' more than a second has passed since the form appeared. The form is shown, hidden and closed all
' on that thread.
Imports System

Namespace Telsano.Utility

    Public Class AwSplash

        Private _splashScreen As Form

        Private _requestedToEnd As Boolean = False

        Public Sub BeginSplash(ByVal splashScreen As Form)

            _splashScreen = splashScreen
            Dim t As New System.Threading.Thread(AddressOf splash_Thread)
            t.Start()

        End Sub

        Public Sub EndSplash()

            _requestedToEnd = True

        End Sub

        Private Sub splash_Thread()

            ' TicksPerSecond is 10,000,000; if EndSplash is called 0.3 seconds after showing, the
            ' loop keeps running until the elapsed ticks exceed one second.
            Const MINIMUM_FOLLOW As Long = TimeSpan.TicksPerSecond
            Dim shownAt As Long

            _splashScreen.Show()
            _splashScreen.Update()
            shownAt = System.DateTime.Now.Ticks


            Do
                'Windowsのメッセージをさばくためにスリープさせる
                System.Threading.Thread.Sleep(10)
                ' The form belongs to this thread, which has no other message loop, so DoEvents
                ' here is what processes its messages.
                System.Windows.Forms.Application.DoEvents()

                If _requestedToEnd _
                        AndAlso MINIMUM_FOLLOW < (System.DateTime.Now.Ticks - shownAt) Then

                    Exit Do
                End If

            Loop

            _splashScreen.Hide()
            _splashScreen.Close()

        End Sub

    End Class

End Namespace
