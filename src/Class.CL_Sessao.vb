''' <summary>
''' Holds one set of session values in memory: the signed-in user and their level, database
''' connection details, licence and demo flags, a settings-file path, a sector-access string and the
''' company in use. Each property reads and writes its own private field directly, with no checks,
''' conversions or links between them, so whatever a caller last assigned is what later readers get.
''' Until set, strings are empty, the level is zero, Licenciado is False and VersaoDemo is True.
''' </summary>
Public Class cl_sessao

    Private myUserId As String = String.Empty
    Private myUserName As String = String.Empty
    Private myUserNivel As Integer = 0
    Private myConnectionString As String = String.Empty
    Private myLicenciado As Boolean = False
    ''' <summary>
    ''' This starts True while myLicenciado starts False, and neither setter touches the other flag,
    ''' so callers must keep the pair consistent themselves.
    ''' </summary>
    Private myVersaoDemo As Boolean = True
    Private myServidor As String = String.Empty
    Private mySqlUser As String = String.Empty
    Private mySqlPassword As String = String.Empty
    Private myNomeBaseDados As String = String.Empty
    Private myFicheiroIni As String = String.Empty
    Private myAcessoSectores As String = String.Empty
    Private myEmpresa As String = String.Empty
    Private myEmpresa_Nome As String = String.Empty

    Property User_Id() As String
        Get
            Return myUserId
        End Get
        Set(ByVal Value As String)
            myUserId = Value
        End Set
    End Property

    Property User_Name() As String
        Get
            Return myUserName
        End Get
        Set(ByVal Value As String)
            myUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted; the class enforces no range or meaning for the level.
    ''' </summary>
    Property User_Nivel() As Integer
        Get
            Return myUserNivel
        End Get
        Set(ByVal Value As Integer)
            myUserNivel = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as given and is never built from or checked against Servidor,
    ''' NomeBaseDados, SqlUser or SqlPassword, so changing those leaves this string unchanged.
    ''' </summary>
    Property ConnectionString() As String
        Get
            Return myConnectionString
        End Get
        Set(ByVal Value As String)
            myConnectionString = Value
        End Set
    End Property

    Property Licenciado() As Boolean
        Get
            Return myLicenciado
        End Get
        Set(ByVal Value As Boolean)
            myLicenciado = Value
        End Set
    End Property

    Property VersaoDemo() As Boolean
        Get
            Return myVersaoDemo
        End Get
        Set(ByVal Value As Boolean)
            myVersaoDemo = Value
        End Set
    End Property

    Property Servidor() As String
        Get
            Return myServidor
        End Get
        Set(ByVal Value As String)
            myServidor = Value
        End Set
    End Property

    Property NomeBaseDados() As String
        Get
            Return myNomeBaseDados
        End Get
        Set(ByVal Value As String)
            myNomeBaseDados = Value
        End Set
    End Property

    Property SqlUser() As String
        Get
            Return mySqlUser
        End Get
        Set(ByVal Value As String)
            mySqlUser = Value
        End Set
    End Property

    Property SqlPassword() As String
        Get
            Return mySqlPassword
        End Get
        Set(ByVal Value As String)
            mySqlPassword = Value
        End Set
    End Property

    Property FicheiroIni() As String
        Get
            Return myFicheiroIni
        End Get
        Set(ByVal Value As String)
            myFicheiroIni = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as one raw string; no splitting or parsing happens here.
    ''' </summary>
    Property AcessoSectores() As String
        Get
            Return myAcessoSectores
        End Get
        Set(ByVal Value As String)
            myAcessoSectores = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is backed by myEmpresa, and Empresa_Uso_Nome by myEmpresa_Nome; neither setter
    ''' updates the other.
    ''' </summary>
    Property Empresa_Uso() As String
        Get
            Return myEmpresa
        End Get
        Set(ByVal Value As String)
            myEmpresa = Value
        End Set
    End Property

    Property Empresa_Uso_Nome() As String
        Get
            Return myEmpresa_Nome
        End Get
        Set(ByVal Value As String)
            myEmpresa_Nome = Value
        End Set
    End Property

End Class
