
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property SettingsFile() As String
        Get
            Return CType(Me("SettingsFile"),String)
        End Get
        Set
            Me("SettingsFile") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("YR bAU1 TI/YR bAU1 TI|AB")>  _
    Public Property PubmedFormats() As String
        Get
            Return CType(Me("PubmedFormats"),String)
        End Get
        Set
            Me("PubmedFormats") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("3.000")>  _
    Public Property WebTimeOut() As String
        Get
            Return CType(Me("WebTimeOut"),String)
        End Get
        Set
            Me("WebTimeOut") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("JAMA{AU3>6<,>. TI. iJN. YR;VO:PG.}{^<N>}{}/All authors{AU<,>. TI. iJN. YR;VO:PG.}{^<N>}{}")>  _
    Public Property CitationFormat() As String
        Get
            Return CType(Me("CitationFormat"),String)
        End Get
        Set
            Me("CitationFormat") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property FixesFile() As String
        Get
            Return CType(Me("FixesFile"),String)
        End Get
        Set
            Me("FixesFile") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("EN{ADDIN EN.CITE <EndNote>,<Cite,Author|0,Year|0,title,volume,pages,accession" & _ 
        "-num,SECONDARY_TITLE,authors,author}/EN2{ADDIN EN.CITE <EndNote>,<Cite,Author|0,Y" & _ 
        "ear,title,volume,pages,accession-num,SECONDARY_TITLE,authors,author}")>  _
    Public Property ImportFormat() As String
        Get
            Return CType(Me("ImportFormat"),String)
        End Get
        Set
            Me("ImportFormat") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("15.000")>  _
    Public Property PDFDownloadTimeOut() As String
        Get
            Return CType(Me("PDFDownloadTimeOut"),String)
        End Get
        Set
            Me("PDFDownloadTimeOut") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.ncbi.nlm.nih.gov/sites/entrez?b=pubmed&otool=YOUR_OTOOL_ID&term=")>  _
    Public Property PubmedWebString() As String
        Get
            Return CType(Me("PubmedWebString"),String)
        End Get
        Set
            Me("PubmedWebString") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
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
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.FixAbbrev.MySettings
            Get
                Return Global.FixAbbrev.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
