Imports System.Xml
Imports BatchImagePath

''' <summary>
''' Works on the working copy of the sample ACConfig that stubs/with-stubs.sh makes, and puts its
''' text back after each test.
''' </summary>
Public Class ServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Read when the instance is made, which xUnit does for each test, so Dispose puts back the
    ''' file as it stood before that test.
    ''' </summary>
    Private ReadOnly Original As String = File.ReadAllText(kfxACConfig.ACConfigFilePath)

    ''' <summary>
    ''' Reloads the file from disk and returns the Host of each Service under the given type, in
    ''' document order.
    ''' </summary>
    Private Shared Function Hosts(ByVal type As String) As String()
        Dim config As New XmlDocument
        config.Load(kfxACConfig.ACConfigFilePath)
        Return config.SelectNodes("/ACConfig/Services/" & type & "/Service").Cast(Of XmlNode).Select(Function(n) n.Attributes("Host").Value).ToArray()
    End Function

    Private Shared Function Service(ByVal type As String, ByVal host As String) As KofaxService
        Return New KofaxService With {.Type = type, .Host = host, .Protocol = "http", .Port = 2430}
    End Function

    <Fact>
    Public Sub InitReadsLicensingThenBatchNotificationServices()
        kfxACConfig.Init(kfxACConfig.ACConfigFilePath)
        Assert.Equal(2, kfxACConfig.Services.Count)
        Dim licensing As KofaxService = kfxACConfig.Services(0)
        Assert.Equal({"Licensing", "localhost", "http", "2424"}, {licensing.Type, licensing.Host, licensing.Protocol, CStr(licensing.Port)})
        Dim notification As KofaxService = kfxACConfig.Services(1)
        Assert.Equal({"BatchNotification", "127.0.0.1", "tcp", "2425"}, {notification.Type, notification.Host, notification.Protocol, CStr(notification.Port)})
    End Sub

    <Fact>
    Public Sub InitReadsAServiceWithoutPortAsPortZero()
        ' Dropping the Port attribute of the 2425 service shows that a missing port is read as 0
        ' instead of failing.
        File.WriteAllText(kfxACConfig.ACConfigFilePath, Original.Replace(" Port=""2425""", ""))
        kfxACConfig.Init(kfxACConfig.ACConfigFilePath)
        Assert.Equal(2, kfxACConfig.Services.Count)
        Assert.Equal(0, kfxACConfig.Services(1).Port)
    End Sub

    <Fact>
    Public Sub PingedServiceDescribesItself()
        Dim s As KofaxService = Service("Licensing", "127.0.0.1")
        ' Before Ping the text holds only type, protocol, host and port; after Ping and a note,
        ' the status and the note come before the period.
        Assert.Equal("Licensing Service on http://127.0.0.1:2430." & vbCrLf, s.ToString())
        s.Ping()
        s.Note = "main"
        Assert.Equal("Licensing Service on http://127.0.0.1:2430 is pingable (main)." & vbCrLf, s.ToString())
    End Sub

    <Fact>
    Public Sub LicenseServiceExistAnswersForPresentAndAbsentHosts()
        Assert.True(kfxACConfig.LicenseServiceExist("localhost"))
        Assert.False(kfxACConfig.LicenseServiceExist("127.0.0.1"))
    End Sub

    <Fact>
    Public Sub AddServiceAddsWithKeyAndRefusesAKnownLicensingHost()
        kfxACConfig.AddService(Service("BatchNotification", "localhost"))
        ' A Licensing service for localhost already exists, so this second add leaves the file
        ' unchanged, as the Hosts check below shows.
        kfxACConfig.AddService(Service("Licensing", "localhost"))
        Assert.Equal({"127.0.0.1", "localhost"}, Hosts("BatchNotification"))
        Assert.Equal({"localhost"}, Hosts("Licensing"))
        Dim config As New XmlDocument
        config.Load(kfxACConfig.ACConfigFilePath)
        Dim added As XmlNode = config.SelectSingleNode("/ACConfig/Services/BatchNotification/Service[@Host='localhost']")
        Assert.Equal("BatchNotification\Batch Notification Service", added.Attributes("Key").Value)
        ' The added entry takes its port, 2430, from the KofaxService that was passed in, not the
        ' 2425 of the existing entry.
        Assert.Equal("2430", added.Attributes("Port").Value)
    End Sub

    <Fact>
    Public Sub RemoveServiceAndMakeTopServiceChangeTheFile()
        kfxACConfig.AddService(Service("Licensing", "127.0.0.1"))
        kfxACConfig.MakeTopService(Service("Licensing", "127.0.0.1"))
        Assert.Equal({"127.0.0.1", "localhost"}, Hosts("Licensing"))
        ' The file's localhost entry has port 2424 while this one has 2430, yet it is removed, so
        ' the port plays no part in the match.
        kfxACConfig.RemoveService(Service("Licensing", "localhost"))
        Assert.Equal({"127.0.0.1"}, Hosts("Licensing"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(kfxACConfig.ACConfigFilePath, Original)
    End Sub
End Class
