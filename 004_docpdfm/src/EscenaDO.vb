''' <summary>
''' Scene header values. They are stored as Object but can only be set through String properties, so
''' each field holds a String or Nothing.
''' </summary>
Public Class EscenaDO

    ''' <summary>
    ''' Every field starts as Nothing, so reading a property whose setter has not run yields Nothing
    ''' through CStr rather than an empty string.
    ''' </summary>
    Private _Referencia As Object
    Private _SetupFullFileName As Object
    Private _Vendedor As Object
    Private _Programa As Object
    Private _Codigo As Object
    Private _Grupo As Object
    Private _AcabadoPuerta As Object
    Private _AcabadoCasco As Object
    Private _Tirador As Object
    Private _Perforacion As Object
    Private _Cristal As Object
    Private _AlturaZocalo As Object
    Private _Encimera As Object
    Private _Zocalo As Object
    Private _Cornisa As Object

    ''' <summary>
    ''' Each property below follows the same pair: the getter converts the stored Object back with
    ''' CStr, and the setter assigns the incoming String straight to its own field, with no field
    ''' shared between properties.
    ''' </summary>
    Public Property Referencia As String
        Get
            ' CStr only passes the stored String back, because the setter never stores any other
            ' type.
            Return CStr(_Referencia)
        End Get
        Set(value As String)
            ' No trimming, validation or defaulting happens here, so an empty string and Nothing
            ' remain distinct values for callers to test.
            _Referencia = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this property does not check that the name refers to an existing file; it is held as
    ''' plain text.
    ''' </summary>
    Public Property SetupFullFileName As String
        Get
            Return CStr(_SetupFullFileName)
        End Get
        Set(value As String)
            _SetupFullFileName = value
        End Set
    End Property

    Public Property Vendedor As String
        Get
            Return CStr(_Vendedor)
        End Get
        Set(value As String)
            _Vendedor = value
        End Set
    End Property

    Public Property Programa As String
        Get
            Return CStr(_Programa)
        End Get
        Set(value As String)
            _Programa = value
        End Set
    End Property

    Public Property Codigo As String
        Get
            Return CStr(_Codigo)
        End Get
        Set(value As String)
            _Codigo = value
        End Set
    End Property

    ''' <summary>
    ''' Getters have no side effects, so the properties can be read in any order and as often as
    ''' needed.
    ''' </summary>
    Public Property Grupo As String
        Get
            Return CStr(_Grupo)
        End Get
        Set(value As String)
            _Grupo = value
        End Set
    End Property

    Public Property AcabadoPuerta As String
        Get
            Return CStr(_AcabadoPuerta)
        End Get
        Set(value As String)
            _AcabadoPuerta = value
        End Set
    End Property

    Public Property AcabadoCasco As String
        Get
            Return CStr(_AcabadoCasco)
        End Get
        Set(value As String)
            _AcabadoCasco = value
        End Set
    End Property

    Public Property Tirador As String
        Get
            Return CStr(_Tirador)
        End Get
        Set(value As String)
            _Tirador = value
        End Set
    End Property

    Public Property Perforacion As String
        Get
            Return CStr(_Perforacion)
        End Get
        Set(value As String)
            _Perforacion = value
        End Set
    End Property

    Public Property Cristal As String
        Get
            Return CStr(_Cristal)
        End Get
        Set(value As String)
            _Cristal = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text like the others, with no numeric parsing, so any conversion and its failure
    ''' handling are left to the code that reads it.
    ''' </summary>
    Public Property AlturaZocalo As String
        Get
            Return CStr(_AlturaZocalo)
        End Get
        Set(value As String)
            _AlturaZocalo = value
        End Set
    End Property

    Public Property Encimera As String
        Get
            Return CStr(_Encimera)
        End Get
        Set(value As String)
            _Encimera = value
        End Set
    End Property

    Public Property Zocalo As String
        Get
            Return CStr(_Zocalo)
        End Get
        Set(value As String)
            _Zocalo = value
        End Set
    End Property

    Public Property Cornisa As String
        Get
            Return CStr(_Cornisa)
        End Get
        Set(value As String)
            ' Assigning Nothing returns the field to its initial state, after which the getter
            ' returns Nothing again.
            _Cornisa = value
        End Set
    End Property
End Class
