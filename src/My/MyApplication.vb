' Stops the application at startup unless the installed capture software reports version 7.5 or
' later. It also loads assemblies the runtime cannot find from that software's install folder.
' Both the version and the folder come from the same machine-wide registry key. The resolver is
' registered before the version check runs.
Imports Microsoft.Win32

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox(e.Exception.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
        End Sub

        Private Function MyResolveEventHandler(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
            Dim assemblyText As String = args.Name
            Dim assemblyPath As String = assemblyText.Split(","c)(0) & ".dll"

            Dim reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Kofax Image Products\Ascent Capture\3.0", False)
            Try
                ' Concatenating with an empty string turns a missing EXEPath value into "", which
                ' leaves just the bare file name.
                assemblyPath = IO.Path.Combine("" & reg.GetValue("EXEPath"), assemblyPath)
            Finally
                If Not reg Is Nothing Then reg.Dispose()
            End Try

            Debug.Print("Loading assembly from: " & assemblyPath)
            ' Nothing lets the runtime go on with its own fallback, e.g. for a satellite resource.
            If Not IO.File.Exists(assemblyPath) Then Return Nothing

            Return System.Reflection.Assembly.LoadFile(assemblyPath)
        End Function

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Registered first so that dependencies loaded later can be found in the install
            ' folder.
            AddHandler System.AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler

            ' A bit helps to figure out whats wrong...
            Debug.Print("Starting BatchImagePath")

            Dim shouldCancel As Boolean = False
            Try
                Dim reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Kofax Image Products\Ascent Capture\3.0", False)
                ' Invariant culture makes "7.5" parse the same way under any locale. A missing
                ' key, a missing value or unparsable text falls to the Catch and is treated as too
                ' old.
                Dim captureVersion As Decimal = Decimal.Parse(reg.GetValue("CurrentVersion").ToString, Globalization.CultureInfo.InvariantCulture)
                reg.Close()
                Debug.Print("Detected Capture version " & captureVersion)

                ' For example, 7.0 cancels while 8.0 continues.
                If captureVersion < 7.5 Then
                    MessageBox.Show("Ascent Capture 7.5 or later is required to run this utility." & vbLf & vbLf & "Application will close.", "Warning", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    shouldCancel = True
                End If
            Catch
                MessageBox.Show("Ascent Capture 7.5 or later is required to run this utility." & vbLf & vbLf & "Application will close.", "Warning", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                shouldCancel = True
            End Try

            ' Cancelling here stops the application before its main form opens.
            If shouldCancel Then e.Cancel = True
        End Sub
    End Class

End Namespace
