' Makes sure a SolidWorks instance is running once the splash form appears, then closes the form.
' When no running instance can be attached to, it finds the executable path and launches the
' program. The path comes from saved settings, or is found by briefly creating an instance through
' COM. It then polls until the new instance can be attached to, waits a little longer, and
' releases the COM reference.
Imports SolidWorks.Interop.sldworks
Imports System.Runtime.InteropServices
Imports System.Threading

Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub SplashScreen1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ' Pumping messages lets the splash form paint before the blocking COM calls begin.
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()

        Dim swApp As SldWorks

        Try
            ' GetObject with no path attaches only to an instance that is already running. If
            ' there is none it throws, and the catch block starts one.
            swApp = GetObject(, "SldWorks.Application")
            Marshal.ReleaseComObject(swApp)
            swApp = Nothing
        Catch ex As Exception
            Try
                'If file does not exist
                Dim exePath As String
                ' When the cached path is missing, a COM instance is created only to read its
                ' executable folder, and that instance is then shut down.
                If Not My.Computer.FileSystem.FileExists(My.Settings.SWPath) Then
                    swApp = CreateObject("SldWorks.Application")
                    exePath = swApp.GetExecutablePath & "\SLDWORKS.exe"
                    My.Settings.SWPath = exePath

                    swApp.ExitApp()

                    swApp = Nothing
                    Application.DoEvents()
                    Application.DoEvents()
                    Application.DoEvents()
                Else
                    exePath = My.Settings.SWPath
                End If

                'Start the process myself
                Dim SWProc As Process

                ' Starting the executable as its own process lets it open maximized.
                Dim startInfo As New ProcessStartInfo With {.FileName = exePath,
                                                            .CreateNoWindow = False,
                                                            .WindowStyle = ProcessWindowStyle.Maximized}

                SWProc = Process.Start(startInfo)
                If SWProc IsNot Nothing Then SWProc.Dispose()

                swApp = Nothing

                Try
                    swApp = GetObject(, "SldWorks.Application")
                Catch ex2 As Exception
                    'Do nothing
                End Try


                Dim cnt As Integer = 1
                ' The counter starts at 1 and the loop stops before 25, so there are at most 24
                ' tries 200 ms apart, about 4.8 s in total.
                Do While swApp Is Nothing And cnt < 25

                    Application.DoEvents()
                    Thread.Sleep(200)

                    Try
                        swApp = GetObject(, "SldWorks.Application")
                    Catch ex3 As Exception
                        'Do nothing
                    End Try

                    cnt += 1
                    Application.DoEvents()
                Loop

                Thread.Sleep(1400) 'Try and give SW time to finish loading!

                Marshal.ReleaseComObject(swApp)
                swApp = Nothing


            Catch ex6 As Exception
                'If all that failed, close this and hope for the best.
                Me.Close()
            End Try
        End Try

        ' Runs after either path, so the splash always closes.
        Me.Close()

    End Sub
End Class
