' Exposes typed application settings on top of ApplicationSettingsBase: four read-only,
' application-scoped column lists plus user-scoped, writable server, report, project, iteration
' and refresh values. Each property reads or writes the base-class indexer under its own string
' key and casts the result to the declared type, so a key must match its setting name exactly. One
' synchronized shared instance is handed out through Default and the My.Settings module property.
' In a WindowsForms build, the first read of Default also hooks application shutdown so that
' settings are saved on exit when the application asks for it.
Option Strict On
Option Explicit On



<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    ''' <summary>
    ''' Built once when the class is initialized; Synchronized wraps it so calls on the shared
    ''' instance are serialized across threads.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)
    
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
''' <summary>
''' Becomes True once the shutdown handler is attached, so the handler is never added twice and Save
''' never runs twice at exit.
''' </summary>
Private Shared addedHandler As Boolean

''' <summary>
''' Private lock target used only for the one-time handler registration in Default.
''' </summary>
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
           ' Double-checked test: the outer check skips the lock on every later read, and the
           ' inner check stops a thread that waited at the lock from adding the handler a second
           ' time.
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
    
    ''' <summary>
    ''' Application-scoped, so there is no setter; the value comes from configuration or this
    ''' default, a comma-separated list of bracketed field reference names joined from several
    ''' literals.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[System.Id],[System.Rev],[System.Title],[System.State],[System.CreatedDate],[System.Assig"& _ 
        "nedTo],[System.ChangedDate],[System.ChangedBy],[System.WorkItemType],[Conchango."& _ 
        "TeamSystem.Scrum.EstimatedEffort],[Conchango.TeamSystem.Scrum.WorkRemaining],[Sy"& _ 
        "stem.TeamProject]")>  _
    Public ReadOnly Property WISelectColumnsCommon() As String
        Get
            ' The indexer returns Object, and CType fails if the stored value is not a String.
            Return CType(Me("WISelectColumnsCommon"),String)
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[System.IterationId],[System.IterationPath],[Conchango.TeamSystem.Scrum.BusinessPr"& _ 
        "iority],[Conchango.TeamSystem.Scrum.DeliveryOrder],[Conchango.TeamSystem.Scrum.T"& _ 
        "eam],[System.Description]")>  _
    Public ReadOnly Property WISelectColumnsProductBacklog() As String
        Get
            Return CType(Me("WISelectColumnsProductBacklog"),String)
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[System.WorkItemType]")>  _
    Public ReadOnly Property WISelectColumnsSprintBacklog() As String
        Get
            Return CType(Me("WISelectColumnsSprintBacklog"),String)
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[Conchango.TeamSystem.Scrum.SprintStart],[Conchango.TeamSystem.Scrum.SprintEnd],[Sys"& _ 
        "tem.Description]")>  _
    Public ReadOnly Property WISelectColumnsSprint() As String
        Get
            Return CType(Me("WISelectColumnsSprint"),String)
        End Get
    End Property
    
    ''' <summary>
    ''' User-scoped settings can be set at run time, but a new value lives only in memory until Save
    ''' is called; Reload discards it.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("devtfs.example")>  _
    Public Property TFSServerName() As String
        Get
            Return CType(Me("TFSServerName"),String)
        End Get
        Set
            Me("TFSServerName") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://devtfs.example/ReportServer")>  _
    Public Property TFSReportServerURL() As String
        Get
            Return CType(Me("TFSReportServerURL"),String)
        End Get
        Set
            Me("TFSReportServerURL") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("?%2fSample+Project%2f(Hidden)+Sprint+Burndown+Chart+Small&rs:Command=Rend"& _ 
        "er&rs:Format=IMAGE&rc:OutputFormat=PNG&rc:PageHeight=3.2in&rc:PageWidth=4.5in&rc"& _ 
        ":MarginLeft=0in&rc:MarginTop=0in&rc:MarginRight=0in&rc:MarginBottom=0in")>  _
    Public Property TFSReportURL() As String
        Get
            Return CType(Me("TFSReportURL"),String)
        End Get
        Set
            Me("TFSReportURL") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Sample Project")>  _
    Public Property TeamProjectName() As String
        Get
            Return CType(Me("TeamProjectName"),String)
        End Get
        Set
            Me("TeamProjectName") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Sample Project\Core Suite\Sprint 1")>  _
    Public Property IterationPath() As String
        Get
            Return CType(Me("IterationPath"),String)
        End Get
        Set
            Me("IterationPath") = value
        End Set
    End Property
    
    ''' <summary>
    ''' The default text "True" is converted to Boolean by the settings infrastructure when no saved
    ''' value exists.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property AutoRefresh() As Boolean
        Get
            Return CType(Me("AutoRefresh"),Boolean)
        End Get
        Set
            Me("AutoRefresh") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Held in seconds: the default of 1200 is 20 minutes, and the options dialog shows and edits
    ''' this value in whole minutes.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1200")>  _
    Public Property RefreshIntervalSeconds() As Integer
        Get
            Return CType(Me("RefreshIntervalSeconds"),Integer)
        End Get
        Set
            Me("RefreshIntervalSeconds") = value
        End Set
    End Property
End Class

Namespace My
    
    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.SfTSQuickBoard.MySettings
            Get
                ' Going through Default means every My.Settings access shares one instance and
                ' triggers the shutdown-handler registration.
                Return Global.SfTSQuickBoard.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
