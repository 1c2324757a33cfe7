Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class LiveUpdateClient
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LiveUpdateClient.LiveUpdateClient", GetType(LiveUpdateClient).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to 中国.
        '''</summary>
        Friend Shared ReadOnly Property Chine() As String
            Get
                Return ResourceManager.GetString("Chine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to 中文.
        '''</summary>
        Friend Shared ReadOnly Property Chinois() As String
            Get
                Return ResourceManager.GetString("Chinois", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to and.
        '''</summary>
        Friend Shared ReadOnly Property strAnd() As String
            Get
                Return ResourceManager.GetString("strAnd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to About....
        '''</summary>
        Friend Shared ReadOnly Property strButtonAbout() As String
            Get
                Return ResourceManager.GetString("strButtonAbout", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend Shared ReadOnly Property strButtonClose() As String
            Get
                Return ResourceManager.GetString("strButtonClose", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Help.
        '''</summary>
        Friend Shared ReadOnly Property strButtonHelp() As String
            Get
                Return ResourceManager.GetString("strButtonHelp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to More Info &gt;&gt;&gt;.
        '''</summary>
        Friend Shared ReadOnly Property strButtonMoreInfo() As String
            Get
                Return ResourceManager.GetString("strButtonMoreInfo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remember me.
        '''</summary>
        Friend Shared ReadOnly Property strButtonRememberMe() As String
            Get
                Return ResourceManager.GetString("strButtonRememberMe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Settings....
        '''</summary>
        Friend Shared ReadOnly Property strButtonSettings() As String
            Get
                Return ResourceManager.GetString("strButtonSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend Shared ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error.
        '''</summary>
        Friend Shared ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Information.
        '''</summary>
        Friend Shared ReadOnly Property strInformation() As String
            Get
                Return ResourceManager.GetString("strInformation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Informations.
        '''</summary>
        Friend Shared ReadOnly Property strInformations() As String
            Get
                Return ResourceManager.GetString("strInformations", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Day available.
        '''</summary>
        Friend Shared ReadOnly Property strLabelDay() As String
            Get
                Return ResourceManager.GetString("strLabelDay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0} days available.
        '''</summary>
        Friend Shared ReadOnly Property strLabelDays() As String
            Get
                Return ResourceManager.GetString("strLabelDays", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No Notifications found.
        '''</summary>
        Friend Shared ReadOnly Property strNoNotificationsFound() As String
            Get
                Return ResourceManager.GetString("strNoNotificationsFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No connection to Update Server.
        '''</summary>
        Friend Shared ReadOnly Property strNoServerConnection() As String
            Get
                Return ResourceManager.GetString("strNoServerConnection", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0} of {1}.
        '''</summary>
        Friend Shared ReadOnly Property strOneOfSeveral() As String
            Get
                Return ResourceManager.GetString("strOneOfSeveral", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Searching for Notifications ....
        '''</summary>
        Friend Shared ReadOnly Property strSearchingForNotifications() As String
            Get
                Return ResourceManager.GetString("strSearchingForNotifications", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update.
        '''</summary>
        Friend Shared ReadOnly Property strUpdate() As String
            Get
                Return ResourceManager.GetString("strUpdate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Updates.
        '''</summary>
        Friend Shared ReadOnly Property strUpdates() As String
            Get
                Return ResourceManager.GetString("strUpdates", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
