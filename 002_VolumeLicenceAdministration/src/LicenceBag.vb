' Builds and holds one set of shared application objects: localisation, global info, user
' settings, a central-server licence manager, a freeware licence manager and a progress display.
' The constructor runs in a fixed order. The language is read first, the UI culture and the
' resource file follow from it, and then the product version string is composed and handed to both
' licence managers. Each object is then exposed through a read/write property.
Imports System.Threading
Imports System.Reflection
Imports System.Globalization

Public Class LicenceBag
    Private mLocalisation As CalreVo.Kernel.ClaLocalisation
    Private mGlobalInfo As claGlobalInfo
    Private mUserGlobalSettings As claUserGlobalSettings
    Private mLicenceManager As CalreVo.Kernel.claLicenceManagerServeurLN
    Private mLicenceManager_Freeware As CalreVo.Kernel.claLicenceManager
    Private mProgression As claProgression

    ''' <summary>Initialise tous les objet globaux</summary>
    Public Sub New()
        Dim lAssemblies() As System.Reflection.Assembly
        Dim objEx As Exception

        ' If ReadCommonLanguage throws, the exception is kept in objEx and construction carries
        ' on.
        Try
            mLocalisation = New CalreVo.Kernel.ClaLocalisation
            'Définie sur quoi se baser pour tout ce qui utilise Local
            mLocalisation.ReadCommonLanguage()
        Catch ex As Exception
            objEx = ex
        End Try

        ' Setting the UI culture from the language just read makes the resource lookups that
        ' follow use that language.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(Local.Language)

        lAssemblies = System.AppDomain.CurrentDomain.GetAssemblies()

        ' Registers AppData.XML under ResourceIds.IdRes, giving the embedded resource name and
        ' every assembly loaded in the app domain at this point.
        Local.AddRessource(ResourceIds.IdRes, "AppData.XML", "Volume_Licence_Administration.AppData_fr-FR.XML", lAssemblies)

        'Initialises les objets globaux
        mGlobalInfo = New claGlobalInfo

        mUserGlobalSettings = New claUserGlobalSettings

        claGlobalInfo.Version_Produit = String.Format("{0}.{1}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Resources.Text, My.Application.Info.Version.Build)

        mLicenceManager = New CalreVo.Kernel.claLicenceManagerServeurLN
        ' This must follow the line above so that the server manager receives the composed version
        ' string.
        mLicenceManager.Version_Application = claGlobalInfo.Version_Produit

        mLicenceManager_Freeware = New CalreVo.Kernel.claLicenceManager

        ' The freeware manager gets the same version string as Nom_Version, with zero counts and
        ' empty identifiers and texts.
        With mLicenceManager_Freeware
            .LIC_IL = 0
            .LIC_VL = 0 ' 0 => Pas de limitation du nombre de licences
            .LIC_CLV = ""
            .LIC_NbParties = 0
            .LIC_AvecCRCE = False
            .Nom_Produit = ""
            .Nom_Version = claGlobalInfo.Version_Produit
            .LIC_CEV = ""
            .Texte_Application = ""
        End With

        ' Only the object is created here; no progress window appears until its Start is called.
        mProgression = New claProgression()
    End Sub

    ''' <summary>Gestion de l'affichage de la progression</summary>
    ''' <returns>Retourne l'objet claProgression</returns>
    Public Property Progression() As claProgression
        Get
            Return mProgression
        End Get
        Set(ByVal Value As claProgression)
            mProgression = Value
        End Set
    End Property
    ''' <summary>Gestion de la multilangue</summary>
    ''' <returns>Retourne l'object ClaLocalisation</returns>
    Public Property Local() As CalreVo.Kernel.ClaLocalisation
        Get
            Return mLocalisation
        End Get
        Set(ByVal Value As CalreVo.Kernel.ClaLocalisation)
            mLocalisation = Value
        End Set
    End Property
    ''' <summary>Informations techniques diverses</summary>
    ''' <returns>Retourne un objet de type claGlobalInfo</returns>
    Public Property GlobalInfo() As claGlobalInfo
        Get
            Return mGlobalInfo
        End Get
        Set(ByVal Value As claGlobalInfo)
            mGlobalInfo = Value
        End Set
    End Property
    ''' <summary>Paramètres utilisateur</summary>
    ''' <returns>Retourne un objet de type claUserGlobalSettings</returns>
    Public Property UserGlobalSettings() As claUserGlobalSettings
        Get
            Return mUserGlobalSettings
        End Get
        Set(ByVal Value As claUserGlobalSettings)
            mUserGlobalSettings = Value
        End Set
    End Property
    ''' <summary>Gestion des licences pour un serveur central</summary>
    ''' <returns>Retourne l'objet claLicenceManagerServeurLN</returns>
    Public Property LicenceManager() As CalreVo.Kernel.claLicenceManagerServeurLN
        Get
            Return mLicenceManager
        End Get
        Set(ByVal Value As CalreVo.Kernel.claLicenceManagerServeurLN)
            ' A replacement is stored as given, and its Version_Application is not set from
            ' Version_Produit as the constructor does.
            mLicenceManager = Value
        End Set
    End Property
    ''' <summary>Gestion des licences</summary>
    ''' <returns>Retourne use object claLicenceManager</returns>
    Public Property LicenceManager_Freeware() As CalreVo.Kernel.claLicenceManager
        Get
            Return mLicenceManager_Freeware
        End Get
        Set(ByVal Value As CalreVo.Kernel.claLicenceManager)
            ' A replacement is stored as given; the constructor's LIC_ settings and version are
            ' not reapplied to it.
            mLicenceManager_Freeware = Value
        End Set
    End Property

End Class
