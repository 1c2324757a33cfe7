Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LiveUpdateSettings.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
    End Module
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class LiveUpdateSettings_zh
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LiveUpdateSettings.LiveUpdateSettings.zh", GetType(LiveUpdateSettings_zh).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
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
        '''  Sucht eine lokalisierte Zeichenfolge, die About ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAbout() As String
            Get
                Return ResourceManager.GetString("strAbout", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die A Registry key with the given valuepair already exists! ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAlreadyExists() As String
            Get
                Return ResourceManager.GetString("strAlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Application directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strApplicationDir() As String
            Get
                Return ResourceManager.GetString("strApplicationDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Application logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAppLogging() As String
            Get
                Return ResourceManager.GetString("strAppLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die There are pending applications, overwrite? ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAskForOverwrite() As String
            Get
                Return ResourceManager.GetString("strAskForOverwrite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Blocked till: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strBlockedTill() As String
            Get
                Return ResourceManager.GetString("strBlockedTill", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Cancel ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Check for Updates every: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCheckForUpdatesEvery() As String
            Get
                Return ResourceManager.GetString("strCheckForUpdatesEvery", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Chinese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strChinese() As String
            Get
                Return ResourceManager.GetString("strChinese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Common ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCommon() As String
            Get
                Return ResourceManager.GetString("strCommon", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Config directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strConfigDir() As String
            Get
                Return ResourceManager.GetString("strConfigDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Day(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strDays() As String
            Get
                Return ResourceManager.GetString("strDays", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die English ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strEnglish() As String
            Get
                Return ResourceManager.GetString("strEnglish", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Error ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die French ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strFrench() As String
            Get
                Return ResourceManager.GetString("strFrench", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die German ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strGerman() As String
            Get
                Return ResourceManager.GetString("strGerman", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Help ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strHelp() As String
            Get
                Return ResourceManager.GetString("strHelp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hour(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strHours() As String
            Get
                Return ResourceManager.GetString("strHours", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Import XML config ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strImportXMLConfig() As String
            Get
                Return ResourceManager.GetString("strImportXMLConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Italien ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strItalien() As String
            Get
                Return ResourceManager.GetString("strItalien", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Japanese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strJapanese() As String
            Get
                Return ResourceManager.GetString("strJapanese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Language: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLanguage() As String
            Get
                Return ResourceManager.GetString("strLanguage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die LiveUpdate Settings ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLiveUpdate() As String
            Get
                Return ResourceManager.GetString("strLiveUpdate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Log directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLogDir() As String
            Get
                Return ResourceManager.GetString("strLogDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLogging() As String
            Get
                Return ResourceManager.GetString("strLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Minute(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strMinutes() As String
            Get
                Return ResourceManager.GetString("strMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Month(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strMonth() As String
            Get
                Return ResourceManager.GetString("strMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Modified Settings need to be applied. New startinformation
        '''set into the registry. Click &apos;OK&apos; to apply. ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strNewStartInformation() As String
            Get
                Return ResourceManager.GetString("strNewStartInformation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die OK ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strOK() As String
            Get
                Return ResourceManager.GetString("strOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portugese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strPortugese() As String
            Get
                Return ResourceManager.GetString("strPortugese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Request Frequence:  ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strRequestFrequence() As String
            Get
                Return ResourceManager.GetString("strRequestFrequence", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Reset ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strReset() As String
            Get
                Return ResourceManager.GetString("strReset", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Second(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSeconds() As String
            Get
                Return ResourceManager.GetString("strSeconds", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Service Logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strServiceLogging() As String
            Get
                Return ResourceManager.GetString("strServiceLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Settings ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSettings() As String
            Get
                Return ResourceManager.GetString("strSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Show Software under LiveUpdate control only ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strShowSWUnderLUControll() As String
            Get
                Return ResourceManager.GetString("strShowSWUnderLUControll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spain ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSpain() As String
            Get
                Return ResourceManager.GetString("strSpain", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die The new operationframe-directory selected is not empty! Please clean it to get a correct operationframe! ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strTheXMLConfigFile() As String
            Get
                Return ResourceManager.GetString("strTheXMLConfigFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die View ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strView() As String
            Get
                Return ResourceManager.GetString("strView", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Week(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strWeeks() As String
            Get
                Return ResourceManager.GetString("strWeeks", resourceCulture)
            End Get
        End Property
    End Class
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class LiveUpdateSettings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LiveUpdateSettings.LiveUpdateSettings", GetType(LiveUpdateSettings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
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
        '''  Sucht eine lokalisierte Zeichenfolge, die About ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAbout() As String
            Get
                Return ResourceManager.GetString("strAbout", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die A Registry key with the given valuepair already exists! ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAlreadyExists() As String
            Get
                Return ResourceManager.GetString("strAlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Application directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strApplicationDir() As String
            Get
                Return ResourceManager.GetString("strApplicationDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Application logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAppLogging() As String
            Get
                Return ResourceManager.GetString("strAppLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die There are pending applications, overwrite? ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strAskForOverwrite() As String
            Get
                Return ResourceManager.GetString("strAskForOverwrite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Blocked till: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strBlockedTill() As String
            Get
                Return ResourceManager.GetString("strBlockedTill", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Cancel ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Check for Updates every: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCheckForUpdatesEvery() As String
            Get
                Return ResourceManager.GetString("strCheckForUpdatesEvery", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Chinese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strChinese() As String
            Get
                Return ResourceManager.GetString("strChinese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Common ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strCommon() As String
            Get
                Return ResourceManager.GetString("strCommon", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Config directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strConfigDir() As String
            Get
                Return ResourceManager.GetString("strConfigDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Day(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strDays() As String
            Get
                Return ResourceManager.GetString("strDays", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die English ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strEnglish() As String
            Get
                Return ResourceManager.GetString("strEnglish", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Error ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die French ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strFrench() As String
            Get
                Return ResourceManager.GetString("strFrench", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die German ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strGerman() As String
            Get
                Return ResourceManager.GetString("strGerman", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Help ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strHelp() As String
            Get
                Return ResourceManager.GetString("strHelp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hour(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strHours() As String
            Get
                Return ResourceManager.GetString("strHours", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Import XML config ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strImportXMLConfig() As String
            Get
                Return ResourceManager.GetString("strImportXMLConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Italien ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strItalien() As String
            Get
                Return ResourceManager.GetString("strItalien", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Japanese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strJapanese() As String
            Get
                Return ResourceManager.GetString("strJapanese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Language: ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLanguage() As String
            Get
                Return ResourceManager.GetString("strLanguage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die LiveUpdate Settings ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLiveUpdate() As String
            Get
                Return ResourceManager.GetString("strLiveUpdate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Log directory ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLogDir() As String
            Get
                Return ResourceManager.GetString("strLogDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strLogging() As String
            Get
                Return ResourceManager.GetString("strLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Minute(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strMinutes() As String
            Get
                Return ResourceManager.GetString("strMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Month(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strMonth() As String
            Get
                Return ResourceManager.GetString("strMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Modified Settings need to be applied. New startinformation
        '''set into the registry. Click &apos;OK&apos; to apply. ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strNewStartInformation() As String
            Get
                Return ResourceManager.GetString("strNewStartInformation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die OK ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strOK() As String
            Get
                Return ResourceManager.GetString("strOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portugese ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strPortugese() As String
            Get
                Return ResourceManager.GetString("strPortugese", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Request Frequence:  ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strRequestFrequence() As String
            Get
                Return ResourceManager.GetString("strRequestFrequence", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Reset ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strReset() As String
            Get
                Return ResourceManager.GetString("strReset", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Second(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSeconds() As String
            Get
                Return ResourceManager.GetString("strSeconds", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Service Logging ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strServiceLogging() As String
            Get
                Return ResourceManager.GetString("strServiceLogging", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Settings ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSettings() As String
            Get
                Return ResourceManager.GetString("strSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Show Software under LiveUpdate control only ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strShowSWUnderLUControll() As String
            Get
                Return ResourceManager.GetString("strShowSWUnderLUControll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spain ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strSpain() As String
            Get
                Return ResourceManager.GetString("strSpain", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die The new operationframe-directory selected is not empty! Please clean it to get a correct operationframe! ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strTheXMLConfigFile() As String
            Get
                Return ResourceManager.GetString("strTheXMLConfigFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die View ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strView() As String
            Get
                Return ResourceManager.GetString("strView", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Week(s): ähnelt.
        '''</summary>
        Friend Shared ReadOnly Property strWeeks() As String
            Get
                Return ResourceManager.GetString("strWeeks", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
