Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.SettingsBase.Synchronized(New MySettings()),MySettings)
        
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
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("800, 600")>  _
        Public Property ApplicationSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("ApplicationSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("ApplicationSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("50, 50")>  _
        Public Property ApplicationPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("ApplicationPosition"),Global.System.Drawing.Point)
            End Get
            Set
                Me("ApplicationPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ApplicationMaximized() As Boolean
            Get
                Return CType(Me("ApplicationMaximized"),Boolean)
            End Get
            Set
                Me("ApplicationMaximized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("16")>  _
        Public Property FaceTransparency() As Integer
            Get
                Return CType(Me("FaceTransparency"),Integer)
            End Get
            Set
                Me("FaceTransparency") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Red")>  _
        Public Property SelectedColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("SelectedColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("SelectedColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("255, 188, 0")>  _
        Public Property HalfSelectedColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("HalfSelectedColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("HalfSelectedColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Lime")>  _
        Public Property PinColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("PinColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("PinColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("White")>  _
        Public Property FaceColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("FaceColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("FaceColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("32")>  _
        Public Property BgLodTransparency() As Integer
            Get
                Return CType(Me("BgLodTransparency"),Integer)
            End Get
            Set
                Me("BgLodTransparency") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Yellow")>  _
        Public Property BgLodColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("BgLodColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("BgLodColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("32")>  _
        Public Property SelectedTransparency() As Integer
            Get
                Return CType(Me("SelectedTransparency"),Integer)
            End Get
            Set
                Me("SelectedTransparency") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("255")>  _
        Public Property TextureTransparency() As Integer
            Get
                Return CType(Me("TextureTransparency"),Integer)
            End Get
            Set
                Me("TextureTransparency") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("400, 300")>  _
        Public Property PreviewSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("PreviewSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("PreviewSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100, 100")>  _
        Public Property PreviewPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("PreviewPosition"),Global.System.Drawing.Point)
            End Get
            Set
                Me("PreviewPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TextureRootDir() As String
            Get
                Return CType(Me("TextureRootDir"),String)
            End Get
            Set
                Me("TextureRootDir") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreviewShowLights() As Boolean
            Get
                Return CType(Me("PreviewShowLights"),Boolean)
            End Get
            Set
                Me("PreviewShowLights") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreviewMaximized() As Boolean
            Get
                Return CType(Me("PreviewMaximized"),Boolean)
            End Get
            Set
                Me("PreviewMaximized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreviewShowHidden() As Boolean
            Get
                Return CType(Me("PreviewShowHidden"),Boolean)
            End Get
            Set
                Me("PreviewShowHidden") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreviewShowSelected() As Boolean
            Get
                Return CType(Me("PreviewShowSelected"),Boolean)
            End Get
            Set
                Me("PreviewShowSelected") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreviewShowTexture() As Boolean
            Get
                Return CType(Me("PreviewShowTexture"),Boolean)
            End Get
            Set
                Me("PreviewShowTexture") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property PreviewChecker() As Integer
            Get
                Return CType(Me("PreviewChecker"),Integer)
            End Get
            Set
                Me("PreviewChecker") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.P3dUnwrap.My.MySettings
            Get
                Return Global.P3dUnwrap.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
