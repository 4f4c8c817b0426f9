''' <summary>
''' Holds one zone's audio output settings as a plain data object: a Guid identifier, a machine
''' Guid, the zone number, output endpoint, panning, mono, automatic gain control, a music target
''' level and a VST file and configuration. The constructor sets defaults for the audio options
''' only. Every property reads or writes its backing field directly with no checks. Nested enums
''' supply the integer codes for endpoint type, driver, encryption method and gain aggression.
''' </summary>
<CLSCompliant(True)> _
Public Class PlayerSettings
    
    ''' <summary>
    ''' The constructor does not set Id, fk_machine_Id or Zone_Number, so a new instance holds
    ''' Guid.Empty, Guid.Empty and 0 until the caller assigns them.
    ''' </summary>
    Private _Id As Guid
    Private _fk_machine_Id As Guid
    Private _Zone_Number As Integer

    Private _Name As String
    Private _Synchronise_Schedule As Boolean
    Private _Flags As Integer
    Private _Panning As Single
    Private _Mono As Boolean
    Private _Endpoint_Type As SoundcardType
    Private _AGC_Aggression As AGC_Agression
    Private _Music_TargetDB As Single
    Private _Endpoint_Device As Integer
    ''' <summary>
    ''' The constructor does not set VST_File or VST_Config, so both start as Nothing.
    ''' </summary>
    Private _VST_File As String
    Private _VST_Config As String

    ''' <summary>
    ''' The defaults are name Zone, schedule synchronised, flags 0, panning 0, stereo, a WASAPI
    ''' endpoint, Medium gain control and a music target of -6.
    ''' </summary>
    Public Sub New()
        Name = "Zone"
        Synchronise_Schedule = True
        Flags = 0
        Panning = 0
        Mono = False
        Endpoint_Type = PlayerSettings.SoundcardType.WASAPI
        AGC_Aggression = PlayerSettings.AGC_Agression.Medium
        Music_TargetDB = -6
        Endpoint_Device = 1     ' default endpoint
    End Sub

    Public Property Id() As Guid
        Get
            Return _Id
        End Get
        Set(ByVal value As Guid)
            _Id = value
        End Set
    End Property

    Public Property fk_machine_Id() As Guid
        Get
            Return _fk_machine_Id
        End Get
        Set(ByVal value As Guid)
            _fk_machine_Id = value
        End Set
    End Property
    Public Property Zone_Number() As Integer
        Get
            Return _Zone_Number
        End Get
        Set(ByVal value As Integer)
            _Zone_Number = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property
    Public Property Synchronise_Schedule() As Boolean
        Get
            Return Me._Synchronise_Schedule
        End Get
        Set(ByVal value As Boolean)
            Me._Synchronise_Schedule = value
        End Set
    End Property

    Public Property Flags() As Integer
        Get
            Return Me._Flags
        End Get
        Set(ByVal value As Integer)
            Me._Flags = value
        End Set
    End Property

    ''' <summary>
    ''' Panning is stored as given, and this setter enforces no range.
    ''' </summary>
    Public Property Panning() As Single
        Get
            Return Me._Panning
        End Get
        Set(ByVal value As Single)
            Me._Panning = value
        End Set
    End Property

    Public Property Mono() As Boolean
        Get
            Return Me._Mono
        End Get
        Set(ByVal value As Boolean)
            Me._Mono = value
        End Set
    End Property

    ''' <summary>
    ''' Windows is an alias of WDM and both have the value 1, so they compare equal and cannot be
    ''' told apart after assignment.
    ''' </summary>
    Public Enum SoundcardType
        WDM = 1
        Windows = WDM
        ASIO = 2
        WASAPI = 3
    End Enum

    ''' <summary>
    ''' OutputDriver numbers differ from SoundcardType: ASIO is 1 here but 2 there, so casting a
    ''' value from one enum to the other changes its meaning.
    ''' </summary>
    Public Enum OutputDriver
        Windows = 0
        ASIO = 1
    End Enum

    Public Enum EncryptionMethod
        Legacy_Windows = 0
        Current = 1
    End Enum

    ''' <summary>
    ''' Any integer cast to SoundcardType is accepted here, including values outside 1 to 3.
    ''' </summary>
    Public Property Endpoint_Type() As SoundcardType
        Get
            Return Me._Endpoint_Type
        End Get
        Set(ByVal value As SoundcardType)
            Me._Endpoint_Type = value
        End Set
    End Property

    ''' <summary>
    ''' The codes rise with aggression, from 0 for Deactivated to 4 for VeryHard.
    ''' </summary>
    Public Enum AGC_Agression
        Deactivated = 0
        Soft = 1
        Medium = 2
        Hard = 3
        VeryHard = 4
    End Enum

    Public Property AGC_Aggression() As AGC_Agression
        Get
            Return Me._AGC_Aggression
        End Get
        Set(ByVal value As AGC_Agression)
            Me._AGC_Aggression = value
        End Set
    End Property

    Public Property Music_TargetDB() As Single
        Get
            Return Me._Music_TargetDB
        End Get
        Set(ByVal value As Single)
            Me._Music_TargetDB = value
        End Set
    End Property

    Public Property Endpoint_Device() As Integer
        Get
            Return Me._Endpoint_Device
        End Get
        Set(ByVal value As Integer)
            Me._Endpoint_Device = value
        End Set
    End Property

    Public Property VST_File() As String
        Get
            Return Me._VST_File
        End Get
        Set(ByVal value As String)
            Me._VST_File = value
        End Set
    End Property

    Public Property VST_Config() As String
        Get
            Return Me._VST_Config
        End Get
        Set(ByVal value As String)
            Me._VST_Config = value
        End Set
    End Property


End Class
