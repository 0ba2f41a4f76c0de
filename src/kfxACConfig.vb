' Reads and edits the ACConfig XML that lists service hosts. PopulateServicesFromXml rebuilds the
' shared Services list from the file at ACConfigFilePath; Init must run first when a file other
' than the registry's is wanted. AddService, RemoveService and MakeTopService each load the file,
' change one Service element and save it. They do not refresh Services afterwards, so callers
' reread it through PopulateServicesFromXml or LicenseServiceExist.
Imports System.Xml

Public Class kfxACConfig
    Public Shared Services As New List(Of KofaxService)
    Private Shared InitFilePath As String = ""
    ''' <summary>
    ''' The file given to Init, else the one the registry names.
    ''' </summary>
    Public Shared ReadOnly Property ACConfigFilePath() As String
        Get
            If InitFilePath <> "" Then Return InitFilePath
            Return CaptureRegistry.ACConfig
        End Get
    End Property
    ''' <summary>
    ''' Sets the path for all later loads and saves, then fills Services at once, so a missing or
    ''' malformed file throws here.
    ''' </summary>
    Public Shared Sub Init(ByVal FilePath As String)
        InitFilePath = FilePath
        PopulateServicesFromXml()
    End Sub
    ''' <summary>
    ''' Only the Licensing and BatchNotification groups are read, in file order. A missing attribute
    ''' is read as "", and a missing Port as 0.
    ''' </summary>
    Public Shared Sub PopulateServicesFromXml()
        'Reads the ACConfig and builds out the list of Services
        Dim servicelists As New Dictionary(Of String, String)
        Dim configfile As New XmlDocument
        Services.Clear()
        configfile.Load(ACConfigFilePath)
        servicelists.Add("Licensing", "/ACConfig/Services/Licensing/Service")
        servicelists.Add("BatchNotification", "/ACConfig/Services/BatchNotification/Service")

        For Each servicelist In servicelists
            For Each servicenode As XmlNode In configfile.SelectNodes(servicelist.Value)
                Dim service As New KofaxService
                service.Type = servicelist.Key
                service.Host = GetAttributeIfExist(servicenode, "Host")
                service.Protocol = GetAttributeIfExist(servicenode, "Protocol")
                ' Val reads leading digits: "2424" gives 2424, and "" gives 0.
                service.Port = Val(GetAttributeIfExist(servicenode, "Port"))
                Services.Add(service)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rereads the file on every call, replacing Services, and compares the host exactly as it is
    ''' written in the config.
    ''' </summary>
    Public Shared Function LicenseServiceExist(ByVal MachineName As String) As Boolean
        PopulateServicesFromXml()
        For Each s In Services
            If s.Type = "Licensing" And s.Host = MachineName Then Return True
        Next
        Return False
    End Function
    Public Shared Sub AddService(ByVal Service As KofaxService)
        ' Adds the service unless a Licensing entry already has this host; other types are always
        ' added. Or evaluates both sides, so Services is reread from the file even for
        ' non-Licensing types.
        If Not LicenseServiceExist(Service.Host) Or Not Service.Type = "Licensing" Then
            Dim configfile As New XmlDocument
            configfile.Load(ACConfigFilePath)
            Dim ServiceGroupNode As XmlNode = Nothing
            ' When several group elements match, the last one receives the new Service.
            For Each parent As XmlNode In configfile.SelectNodes("/ACConfig/Services/" & Service.Type)
                ServiceGroupNode = parent
            Next
            If ServiceGroupNode Is Nothing Then
                MsgBox("/ACConfig/Services/" & Service.Type & " was not found in ACConfig, service not added.")
                Exit Sub
            End If
            Dim newnode As XmlNode = configfile.CreateElement("Service")
            Dim ProcessString As String = ""
            ' Any other type gets an empty Key. ACIS can be written here, but
            ' PopulateServicesFromXml never reads it back.
            If Service.Type = "Licensing" Then ProcessString = "Licensing\Licensing Service"
            If Service.Type = "BatchNotification" Then ProcessString = "BatchNotification\Batch Notification Service"
            If Service.Type = "ACIS" Then ProcessString = "ACIS\ACI Service"
            AddAttribute(newnode, "Key", ProcessString)
            AddAttribute(newnode, "Host", Service.Host)
            AddAttribute(newnode, "Protocol", Service.Protocol)
            AddAttribute(newnode, "Port", Service.Port)
            ' Enterprise is written only when it is positive, so 0 leaves the attribute out.
            If Service.Enterprise > 0 Then AddAttribute(newnode, "Enterprise", Service.Enterprise)
            ServiceGroupNode.AppendChild(newnode)
            configfile.Save(ACConfigFilePath)
        End If
    End Sub
    Public Shared Sub RemoveService(ByVal Service As KofaxService)
        Dim configfile As New XmlDocument
        configfile.Load(ACConfigFilePath)
        Dim ServiceNode As XmlNode = Nothing
        ' The host is placed inside single quotes in the XPath. When several elements match, only
        ' the last one is removed.
        For Each node As XmlNode In configfile.SelectNodes("/ACConfig/Services/" & Service.Type & "/Service[@Host='" & Service.Host & "']")
            ServiceNode = node
        Next

        If ServiceNode Is Nothing Then
            MsgBox("/ACConfig/Services/" & Service.Type & "/Service[@Host='" & Service.Host & "'] was not found in ACConfig, service not removed.")
        Else
            ServiceNode.ParentNode.RemoveChild(ServiceNode)
            configfile.Save(ACConfigFilePath)
        End If
    End Sub
    Public Shared Sub MakeTopService(ByVal Service As KofaxService)
        Dim configfile As New XmlDocument
        configfile.Load(ACConfigFilePath)
        Dim ServiceNode As XmlNode = Nothing
        For Each node As XmlNode In configfile.SelectNodes("/ACConfig/Services/" & Service.Type & "/Service[@Host='" & Service.Host & "']")
            ServiceNode = node
        Next

        If ServiceNode Is Nothing Then
            MsgBox("/ACConfig/Services/" & Service.Type & "/Service[@Host='" & Service.Host & "'] was not found in ACConfig, no changes made.")
        Else
            ' PrependChild on a node already in the tree moves it to the front of its group.
            ' Services is read in file order, so this service comes first after the next reload.
            ServiceNode.ParentNode.PrependChild(ServiceNode)
            configfile.Save(ACConfigFilePath)
        End If
    End Sub
    Private Shared Function AddAttribute(ByVal Node As XmlNode, ByVal Name As String, ByVal Value As String) As XmlNode
        Dim NewAttribute As XmlAttribute = Node.OwnerDocument.CreateAttribute(Name)
        NewAttribute.Value = Value
        Node.Attributes.Append(NewAttribute)
        Return Node
    End Function
    ''' <summary>
    ''' Node.Attributes(name) returns Nothing when the attribute is absent, and this turns that case
    ''' into "".
    ''' </summary>
    Private Shared Function GetAttributeIfExist(ByVal Node As XmlNode, ByVal AttributeString As String) As String
        Dim attribute As XmlAttribute = Node.Attributes(AttributeString)
        If attribute Is Nothing Then
            Return ""
        Else
            Return attribute.Value
        End If
    End Function
End Class
