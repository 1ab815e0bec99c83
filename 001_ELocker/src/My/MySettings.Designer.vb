Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings 自動保存機能"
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
        
        <Global.System.Configuration.DefaultSettingValueAttribute("COM1"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SerialPortName() As String
            Get
                Return CType(Me("SerialPortName"),String)
            End Get
        End Property
        
        <Global.System.Configuration.DefaultSettingValueAttribute("None"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SerialParity() As Global.System.IO.Ports.Parity
            Get
                Return CType(Me("SerialParity"),Global.System.IO.Ports.Parity)
            End Get
        End Property
        
        <Global.System.Configuration.DefaultSettingValueAttribute("8"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SerialDataBits() As Integer
            Get
                Return CType(Me("SerialDataBits"),Integer)
            End Get
        End Property
        
        <Global.System.Configuration.DefaultSettingValueAttribute("One"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SerialStopBits() As Global.System.IO.Ports.StopBits
            Get
                Return CType(Me("SerialStopBits"),Global.System.IO.Ports.StopBits)
            End Get
        End Property
        
        <Global.System.Configuration.DefaultSettingValueAttribute("False"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ConfirmCard() As Boolean
            Get
                Return CType(Me("ConfirmCard"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.DefaultSettingValueAttribute("True"),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property DisconnectExit() As Boolean
            Get
                Return CType(Me("DisconnectExit"),Boolean)
            End Get
        End Property
    End Class
End Namespace
