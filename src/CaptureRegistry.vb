Imports Microsoft.Win32

''' <summary>
''' Values of the capture installation's registry key, read once.
''' </summary>
Public Class CaptureRegistry
    Private Const CaptureKey As String = "SOFTWARE\Kofax Image Products\Ascent Capture\3.0"
    Public Shared ReadOnly ServerPath As String = GetValue("ServerPath")
    Public Shared ReadOnly ACConfig As String = ServerPath & "\Config\ACConfig.xml"
    Public Shared ReadOnly ACSystemConnection As String = GetValue("ACSystemConnection")

    Private Shared Function GetValue(ByVal Name As String) As String
        Dim reg As RegistryKey = Registry.LocalMachine.OpenSubKey(CaptureKey, False)
        Try
            ' A missing value reads as "".
            Return "" & reg.GetValue(Name)
        Finally
            If Not reg Is Nothing Then reg.Dispose()
        End Try
    End Function
End Class
