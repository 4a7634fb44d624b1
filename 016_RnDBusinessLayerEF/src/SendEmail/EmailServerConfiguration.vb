' Exposes the mail server settings of an application configuration section through
' IEmailServerConfiguration. Each read-only property is declared with a ConfigurationProperty
' attribute and reads its value back through the section indexer under the same key. The
' configuration system supplies the declared default when the attribute is absent and converts the
' text to the property's type before any getter runs.
Imports System.Configuration
Imports RnD.Model.Configuration

Namespace SendEmail
    Public Class EmailServerConfiguration
        Inherits ConfigurationSection
        Implements IEmailServerConfiguration
        ''' <summary>
        ''' The indexer key in each getter must stay identical to the attribute name declared above
        ''' it, or the getter no longer reads that setting.
        ''' </summary>
        <ConfigurationProperty("useDefaultCredentials", DefaultValue:=True, IsRequired:=False)>
        Public ReadOnly Property UseDefaultCredentials As Boolean Implements IEmailServerConfiguration.UseDefaultCredentials
            Get
                Return CBool(Me("useDefaultCredentials"))
            End Get
        End Property

        <ConfigurationProperty("domain", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property Domain() As String Implements IEmailServerConfiguration.Domain
            Get
                Return CStr(Me("domain"))
            End Get
        End Property

        ''' <summary>
        ''' A value in the config file that cannot be converted to Integer makes the configuration
        ''' system raise an error when the section is loaded, not in this getter.
        ''' </summary>
        <ConfigurationProperty("port", DefaultValue:=25, IsRequired:=False)>
        Public ReadOnly Property Port As Integer Implements IEmailServerConfiguration.Port
            Get
                Return CType(Me("port"), Integer)
            End Get
        End Property

        <ConfigurationProperty("host", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property Host As String Implements IEmailServerConfiguration.Host
            Get
                Return CStr(Me("host"))
            End Get
        End Property

        <ConfigurationProperty("globalEmail", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property GlobalEmail As String Implements IEmailServerConfiguration.GlobalEmail
            Get
                Return CStr(Me("globalEmail"))
            End Get
        End Property

        <ConfigurationProperty("globalEmailPassword", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property GlobalEmailPassword As String Implements IEmailServerConfiguration.GlobalEmailPassword
            Get
                ' The password is returned exactly as it is held in the configuration section;
                ' nothing here transforms it.
                Return CStr(Me("globalEmailPassword"))
            End Get
        End Property

        <ConfigurationProperty("globalEmailDisplayName", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property GlobalEmailDisplayName As String Implements IEmailServerConfiguration.GlobalEmailDisplayName
            Get
                Return CStr(Me("globalEmailDisplayName"))
            End Get
        End Property

        ''' <summary>
        ''' This class does no range check, so zero or negative values from the config file are
        ''' passed through as they are.
        ''' </summary>
        <ConfigurationProperty("maxIdleTime", DefaultValue:=100000, IsRequired:=False)>
        Public ReadOnly Property MaxIdleTime As Integer Implements IEmailServerConfiguration.MaxIdleTime
            Get
                Return CType(Me("maxIdleTime"), Integer)
            End Get
        End Property

        <ConfigurationProperty("enableSSL", DefaultValue:=False, IsRequired:=False)>
        Public ReadOnly Property EnableSSL As Boolean Implements IEmailServerConfiguration.EnableSSL
            Get
                Return CBool(Me("enableSSL"))
            End Get
        End Property

        ''' <summary>
        ''' Like MaxIdleTime, the value is passed through without any range check.
        ''' </summary>
        <ConfigurationProperty("timeout", DefaultValue:=1000000, IsRequired:=False)>
        Public ReadOnly Property Timeout As Integer Implements IEmailServerConfiguration.Timeout
            Get
                Return CType(Me("timeout"), Integer)
            End Get
        End Property

        ''' <summary>
        ''' Read independently of enableSSL; this section does not check that the two flags agree.
        ''' </summary>
        <ConfigurationProperty("isImplicitSSLUsed", DefaultValue:=False, IsRequired:=False)>
        Public ReadOnly Property IsImplicitSSLUsed As Boolean Implements IEmailServerConfiguration.IsImplicitSSLUsed
            Get
                Return CBool(Me("isImplicitSSLUsed"))
            End Get
        End Property

        ''' <summary>
        ''' certificateSubject and certificateIssuer are plain strings; nothing here validates them
        ''' against any certificate.
        ''' </summary>
        <ConfigurationProperty("certificateSubject", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property CertificateSubject As String Implements IEmailServerConfiguration.CertificateSubject
            Get
                Return CStr(Me("certificateSubject"))
            End Get
        End Property

        <ConfigurationProperty("certificateIssuer", DefaultValue:="", IsRequired:=False)>
        Public ReadOnly Property CertificateIssuer As String Implements IEmailServerConfiguration.CertificateIssuer
            Get
                Return CStr(Me("certificateIssuer"))
            End Get
        End Property


    End Class
End Namespace
