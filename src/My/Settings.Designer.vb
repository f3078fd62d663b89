Option Strict On
Option Explicit On


Namespace My

    ''' <summary>
    ''' The user-scoped settings behind My.Settings, saved by My.Settings.Save().
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The first day the program ran, as DateTime.ToBinary; 0 = unset.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property FirstRun() As Long
            Get
                Return CType(Me("FirstRun"), Long)
            End Get
            Set(ByVal value As Long)
                Me("FirstRun") = value
            End Set
        End Property

        ''' <summary>
        ''' The last day the program ran, as DateTime.ToBinary; 0 = unset.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property LastRun() As Long
            Get
                Return CType(Me("LastRun"), Long)
            End Get
            Set(ByVal value As Long)
                Me("LastRun") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property LayoutSize() As Double
            Get
                Return CType(Me("LayoutSize"), Double)
            End Get
            Set(ByVal value As Double)
                Me("LayoutSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")> _
        Public Property TipDate() As Date
            Get
                Return CType(Me("TipDate"), Date)
            End Get
            Set(ByVal value As Date)
                Me("TipDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property TipNumber() As Integer
            Get
                Return CType(Me("TipNumber"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TipNumber") = value
            End Set
        End Property

        ''' <summary>
        ''' A Visibility value kept as an Integer (0 = Visible, 2 = Collapsed).
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property TipsVisibility() As Integer
            Get
                Return CType(Me("TipsVisibility"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TipsVisibility") = value
            End Set
        End Property
    End Class
End Namespace
