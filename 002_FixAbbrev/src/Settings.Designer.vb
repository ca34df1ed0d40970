Option Strict On
Option Explicit On


<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property SettingsFile() As String
        Get
            Return CType(Me("SettingsFile"),String)
        End Get
        Set
            Me("SettingsFile") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("YR bAU1 TI/YR bAU1 TI|AB")>  _
    Public Property PubmedFormats() As String
        Get
            Return CType(Me("PubmedFormats"),String)
        End Get
        Set
            Me("PubmedFormats") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("3.000")>  _
    Public Property WebTimeOut() As String
        Get
            Return CType(Me("WebTimeOut"),String)
        End Get
        Set
            Me("WebTimeOut") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("JAMA{AU3>6<,>. TI. iJN. YR;VO:PG.}{^<N>}{}/All authors{AU<,>. TI. iJN. YR;VO:PG.}{^<N>}{}")>  _
    Public Property CitationFormat() As String
        Get
            Return CType(Me("CitationFormat"),String)
        End Get
        Set
            Me("CitationFormat") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property FixesFile() As String
        Get
            Return CType(Me("FixesFile"),String)
        End Get
        Set
            Me("FixesFile") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("EN{ADDIN EN.CITE <EndNote>,<Cite,Author|0,Year|0,title,volume,pages,accession-n"& _ 
        "um,SECONDARY_TITLE,authors,author}/EN2{ADDIN EN.CITE <EndNote>,<Cite,Author|0,Yea"& _ 
        "r,title,volume,pages,accession-num,SECONDARY_TITLE,authors,author}")>  _
    Public Property ImportFormat() As String
        Get
            Return CType(Me("ImportFormat"),String)
        End Get
        Set
            Me("ImportFormat") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("15.000")>  _
    Public Property PDFDownloadTimeOut() As String
        Get
            Return CType(Me("PDFDownloadTimeOut"),String)
        End Get
        Set
            Me("PDFDownloadTimeOut") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.ncbi.nlm.nih.gov/sites/entrez?b=pubmed&otool=OTOOL_ID&term=")>  _
    Public Property PubmedWebString() As String
        Get
            Return CType(Me("PubmedWebString"),String)
        End Get
        Set
            Me("PubmedWebString") = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property UniqueID() As String
        Get
            Return CType(Me("UniqueID"),String)
        End Get
        Set
            Me("UniqueID") = value
        End Set
    End Property
End Class

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.FixAbbrev.MySettings
            Get
                Return Global.FixAbbrev.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
