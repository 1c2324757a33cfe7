Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class LiveUpdateClient_zh
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LiveUpdateClient.LiveUpdateClient.zh", GetType(LiveUpdateClient_zh).Assembly)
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
        
        Friend Shared ReadOnly Property strAnd() As String
            Get
                Return ResourceManager.GetString("strAnd", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonAbout() As String
            Get
                Return ResourceManager.GetString("strButtonAbout", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonClose() As String
            Get
                Return ResourceManager.GetString("strButtonClose", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonHelp() As String
            Get
                Return ResourceManager.GetString("strButtonHelp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonMoreInfo() As String
            Get
                Return ResourceManager.GetString("strButtonMoreInfo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonRememberMe() As String
            Get
                Return ResourceManager.GetString("strButtonRememberMe", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strButtonSettings() As String
            Get
                Return ResourceManager.GetString("strButtonSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strInformation() As String
            Get
                Return ResourceManager.GetString("strInformation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strInformations() As String
            Get
                Return ResourceManager.GetString("strInformations", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strLabelDay() As String
            Get
                Return ResourceManager.GetString("strLabelDay", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strLabelDays() As String
            Get
                Return ResourceManager.GetString("strLabelDays", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strNoNotificationsFound() As String
            Get
                Return ResourceManager.GetString("strNoNotificationsFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strNoServerConnection() As String
            Get
                Return ResourceManager.GetString("strNoServerConnection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strSearchingForNotifications() As String
            Get
                Return ResourceManager.GetString("strSearchingForNotifications", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strUpdate() As String
            Get
                Return ResourceManager.GetString("strUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strUpdates() As String
            Get
                Return ResourceManager.GetString("strUpdates", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
