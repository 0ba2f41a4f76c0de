''' <summary>
''' Holds one configured service (type, host, protocol, port) and the result of pinging it. Ping and
''' IsPingable both try a 50 ms ping of Host and set Pinged only when the ping returns. Exceptions
''' are ignored and leave Pingable unchanged. ToString reports the ping result only after a ping has
''' run.
''' </summary>
Public Structure KofaxService
    Public Type As String
    Public Host As String
    Public Protocol As String
    Public Port As Integer
    Public Enterprise As Integer
    Public Note As String

    Public Sub Ping()
        Try
            Pingable = My.Computer.Network.Ping(Host, 50)
            Pinged = True
        Catch ex As Exception

        End Try
    End Sub
    Public ReadOnly Property IsPingable() As Boolean
        Get
            Try
                Pingable = My.Computer.Network.Ping(Host, 50)
                Pinged = True
            Catch ex As Exception

            End Try
            Return Pingable
        End Get
    End Property
    Public Pingable As Boolean
    Public Pinged As Boolean
    Public Overrides Function ToString() As String
        Dim str As String = Type & " Service on " & Protocol & "://" & Host & ":" & Port
        If Pinged Then
            If Pingable Then
                str &= " is pingable"
            Else
                str &= " is unavailable"
            End If
        End If
        If Not Note = "" Then
            str &= " (" & Note & ")"
        End If
        str &= "." & vbCrLf
        Return str
    End Function
End Structure
