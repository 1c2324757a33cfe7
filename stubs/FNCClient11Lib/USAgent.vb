' Stand-in for the notification client library FNCClient11Lib (COM) and its update server, which
' are not to be had here. Only the members the LiveUpdate client calls. The server is a folder
' holding notifications.xml, reached by a file: URL or over http (for example
' http://127.0.0.1:8765 serving that folder); server/ beside this file is a sample.
' notifications.xml: <server><product code="..."><version number="...">
'   <notification type="update|info" hidden="0|1" name="..." text="..." url="...">content</notification>
' </version></product></server>

Public Enum LanguageCode
    LANGUAGE_CODE_EN_US
End Enum

Public Enum ApplicationContext
    APP_CONTEXT_AGENT
End Enum

Public Enum NotificationProperty
    NOTIFICATION_PROPERTY_PRODUCT_NAME = 1
    NOTIFICATION_PROPERTY_PRODUCT_VERSION = 2
    NOTIFICATION_PROPERTY_TEXT = 3
    NOTIFICATION_PROPERTY_URL = 4
    NOTIFICATION_PROPERTY_CONTENT = 5
    ''' <summary>"1" when the notification is not to be shown, else "0".</summary>
    NOTIFICATION_PROPERTY_HIDDEN = 28
End Enum

Public Class Message
    Public Property Type As String
End Class

Public Class Notification
    Private ReadOnly properties As New Dictionary(Of NotificationProperty, String)
    Private ReadOnly type As String

    Friend Sub New(ByVal element As XElement, ByVal productVersion As String)
        type = CStr(element.Attribute("type"))
        properties(NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_NAME) = CStr(element.Attribute("name"))
        properties(NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_VERSION) = productVersion
        properties(NotificationProperty.NOTIFICATION_PROPERTY_TEXT) = CStr(element.Attribute("text"))
        properties(NotificationProperty.NOTIFICATION_PROPERTY_URL) = CStr(element.Attribute("url"))
        properties(NotificationProperty.NOTIFICATION_PROPERTY_CONTENT) = element.Value.Trim()
        properties(NotificationProperty.NOTIFICATION_PROPERTY_HIDDEN) = If(CStr(element.Attribute("hidden")), "0")
    End Sub

    Public Function GetProperty(ByVal [property] As NotificationProperty) As String
        Return If(properties.ContainsKey([property]), properties([property]), "")
    End Function

    Public Function IsUpdate() As Boolean
        Return "update".Equals(type, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class NotificationCollection
    Private ReadOnly items As List(Of Notification)

    Friend Sub New(ByVal items As List(Of Notification))
        Me.items = items
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return items.Count
        End Get
    End Property

    ''' <summary>1-based, as the COM collection.</summary>
    Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            Return items(index - 1)
        End Get
    End Property
End Class

Public Class USAgent
    ''' <summary>Error codes the server answers with, relative to &amp;H80040000.</summary>
    Public Const PRODUCT_NOT_REGISTERED As Integer = 13001
    Public Const VERSION_NOT_REGISTERED As Integer = 13003

    ' Registrations are the agent's, not one instance's: a product registered through one
    ' USAgent is known to every other.
    Private Shared ReadOnly versions As New Dictionary(Of String, String)
    Private Shared ReadOnly serverUrls As New Dictionary(Of String, String)

    Public Sub Register(ByVal productCode As String, ByVal version As String, ByVal language As LanguageCode, ByVal serverUrl As String, ByVal profile As String, ByVal enabled As Boolean, ByVal tag As String)
        SyncLock versions
            versions(productCode) = version
            serverUrls(productCode) = serverUrl
        End SyncLock
    End Sub

    Public Sub SetNotificationServerURL(ByVal productCode As String, ByVal serverUrl As String)
        SyncLock versions
            serverUrls(productCode) = serverUrl
        End SyncLock
    End Sub

    Public Function IsConnectedToNotificationServer(ByVal productCode As String) As Boolean
        Try
            fetch(productCode)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The notifications of the registered product and version; a product or version the server
    ''' does not know raises &amp;H80040000 + 13001 or + 13003.
    ''' </summary>
    Public Function GetNotificationCollection(ByVal productCode As String) As NotificationCollection
        Dim product As XElement = fetch(productCode).Root.Elements("product").FirstOrDefault(Function(p) CStr(p.Attribute("code")) = productCode)
        If product Is Nothing Then Throw serverError(PRODUCT_NOT_REGISTERED, "product not registered")
        Dim version As String
        SyncLock versions
            version = versions(productCode)
        End SyncLock
        Dim release As XElement = product.Elements("version").FirstOrDefault(Function(v) CStr(v.Attribute("number")) = version)
        If release Is Nothing Then Throw serverError(VERSION_NOT_REGISTERED, "version not registered")
        Return New NotificationCollection(release.Elements("notification").Select(Function(n) New Notification(n, version)).ToList())
    End Function

    ''' <summary>Shows the product's notifications, text and URL, in a plain window.</summary>
    Public Sub ShowNotifications(ByVal productCode As String, ByVal context As ApplicationContext)
        Dim notifications As NotificationCollection = GetNotificationCollection(productCode)
        Dim list As New System.Windows.Forms.ListBox With {.Dock = System.Windows.Forms.DockStyle.Fill}
        For i As Integer = 1 To notifications.Count
            Dim n As Notification = notifications.Item(i)
            If n.GetProperty(NotificationProperty.NOTIFICATION_PROPERTY_HIDDEN) = "0" Then
                list.Items.Add(n.GetProperty(NotificationProperty.NOTIFICATION_PROPERTY_TEXT) & " - " & n.GetProperty(NotificationProperty.NOTIFICATION_PROPERTY_URL))
            End If
        Next
        Dim window As New System.Windows.Forms.Form With {.Text = productCode, .Width = 500, .Height = 200}
        window.Controls.Add(list)
        window.Show()
    End Sub

    Private Function fetch(ByVal productCode As String) As XDocument
        Dim serverUrl As String
        SyncLock versions
            serverUrl = serverUrls(productCode)
        End SyncLock
        Using client As New System.Net.WebClient()
            Return XDocument.Parse(client.DownloadString(serverUrl.TrimEnd("/"c) & "/notifications.xml"))
        End Using
    End Function

    Private Function serverError(ByVal code As Integer, ByVal text As String) As Exception
        Return New System.Runtime.InteropServices.COMException(text, &H80040000 + code)
    End Function
End Class
