Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The IMSE detector read-out limits that IMSEDetector.GetRows batches the rows by.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("24")> _
        Public ReadOnly Property maxNoOfNormalizedRows() As Integer
            Get
                Return CType(Me("maxNoOfNormalizedRows"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("120")> _
        Public ReadOnly Property noRowsPerPort() As Integer
            Get
                Return CType(Me("noRowsPerPort"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("2")> _
        Public ReadOnly Property noOfIMSEPorts() As Integer
            Get
                Return CType(Me("noOfIMSEPorts"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("12")> _
        Public ReadOnly Property maxNoRowsPerPort() As Integer
            Get
                Return CType(Me("maxNoRowsPerPort"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
        Public ReadOnly Property ADCFreq_kHz() As Integer
            Get
                Return CType(Me("ADCFreq_kHz"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("4")> _
        Public ReadOnly Property dummyPixelsInReadout() As Integer
            Get
                Return CType(Me("dummyPixelsInReadout"), Integer)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.DipCheck.My.MySettings
            Get
                Return Global.DipCheck.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
