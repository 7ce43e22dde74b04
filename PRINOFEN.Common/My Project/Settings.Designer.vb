'------------------------------------------------------------------------------
' My.Settings of the library: where the CSV viewer and the notes window were left, and the imaging toolkit's
' licence key (empty unless the host sets one).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property frmCsvLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("frmCsvLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("frmCsvLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("900, 600")>
        Public Property frmCsvSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("frmCsvSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("frmCsvSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Normal")>
        Public Property frmCsvWindowState() As Global.System.Windows.Forms.FormWindowState
            Get
                Return CType(Me("frmCsvWindowState"), Global.System.Windows.Forms.FormWindowState)
            End Get
            Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
                Me("frmCsvWindowState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property frmNoteLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("frmNoteLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("frmNoteLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("800, 500")>
        Public Property frmNoteSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("frmNoteSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("frmNoteSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property GdPictureLicenseKey() As String
            Get
                Return CType(Me("GdPictureLicenseKey"), String)
            End Get
            Set(ByVal value As String)
                Me("GdPictureLicenseKey") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PRINOFEN.Common.My.MySettings
            Get
                Return Global.PRINOFEN.Common.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
