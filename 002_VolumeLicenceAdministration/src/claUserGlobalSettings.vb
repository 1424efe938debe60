' Keeps per-user preferences in an XML ini manager from the Kernel namespace. Load must run first:
' it creates the manager, loads the user's global file or initialises a new one if loading throws,
' reads the licence directory, and then builds spreadsheet settings on the same manager.
' Set_Language, Save_Preferences and Save_Repertoire all call that manager, so they need Load, or
' an assignment through XmlManager, beforehand. Company name, user name, e-mail and SMTP server
' are only held in memory here and are never read or written by this class.
Imports CalreVo

Public Class claUserGlobalSettings
    Private _xmlManager As Kernel.claXmlIniManager
    Private _tableurGlobalSettings As Kernel.claTableurSettings

    Private _nomSociete As String = ""
    Private _userName As String = ""
    Private _userEMail As String = ""
    Private _SMTP_Server As String = ""
    Private _RepLicence As String = ""

    Const SECTION_CALREVO As String = "vla"
    Const CLE_GLOBAL_SETTINGS As String = "preferences"
    Const CLE_LANGUAGE As String = "Language"

    ''' <summary>
    ''' Keys are built from the section, for example "vla.nom_societe".
    ''' </summary>
    Const CLE_NOM_SOCIETE As String = SECTION_CALREVO & ".nom_societe"
    Const CLE_USER_NAME As String = SECTION_CALREVO & ".user_name"
    Const CLE_USER_EMAIL As String = SECTION_CALREVO & ".user_email"
    Const CLE_SMTP_SERVER As String = SECTION_CALREVO & ".smtp_server"
    ''' <summary>
    ''' This key uses the "pref." prefix rather than the section constant.
    ''' </summary>
    Const CLE_REPERTOIRES_LICENCES As String = "pref.repertoire_licences"

    Public Property Tableur() As Kernel.claTableurSettings
        Get
            Tableur = _tableurGlobalSettings
        End Get
        Set(ByVal value As Kernel.claTableurSettings)
            _tableurGlobalSettings = value
        End Set
    End Property

    Public Property Repertoire_Licence() As String
        Get
            Return _RepLicence
        End Get
        Set(ByVal Value As String)
            _RepLicence = Value
        End Set
    End Property

    'Gestionnaire XML
    Public Property XmlManager() As Kernel.claXmlIniManager
        Get
            XmlManager = _xmlManager
        End Get
        Set(ByVal value As Kernel.claXmlIniManager)
            _xmlManager = value
        End Set
    End Property

    Public Property Nom_Societe() As String
        Get
            Return _nomSociete
        End Get
        Set(ByVal Value As String)
            _nomSociete = Value
        End Set
    End Property

    Public Property User_Name() As String
        Get
            User_Name = _userName
        End Get
        Set(ByVal Value As String)
            _userName = Value
        End Set
    End Property

    Public Property User_eMail() As String
        Get
            User_eMail = _userEMail
        End Get
        Set(ByVal Value As String)
            _userEMail = Value
        End Set
    End Property

    Public Property SMTP_Server() As String
        Get
            SMTP_Server = _SMTP_Server
        End Get
        Set(ByVal Value As String)
            _SMTP_Server = Value
        End Set
    End Property

    Public Sub Load(ByVal p_Language As String)
        _xmlManager = New Kernel.claXmlIniManager

        ' Any exception while loading, not just a missing file, leads to a fresh global file.
        Try
            _xmlManager.Load_UserFolderGlobal()
        Catch ex As Exception
            _xmlManager.Init_UserFolderGlobal()
        End Try

        With _xmlManager
            ' An empty string comes back when the key is absent.
            _RepLicence = .GetValue(CLE_GLOBAL_SETTINGS, CLE_REPERTOIRES_LICENCES, "")
        End With

        ' The spreadsheet settings share this manager, so what their Update writes ends up in the
        ' same document that Save_Preferences saves.
        _tableurGlobalSettings = New Kernel.claTableurSettings(_xmlManager)
        _tableurGlobalSettings.Load(p_Language)
    End Sub

    Public Sub Set_Language(ByVal p_Language As String)
        ' This only changes the value in memory; it is written once a later Save runs.
        _xmlManager.SetValue(CLE_GLOBAL_SETTINGS, CLE_LANGUAGE, p_Language)
    End Sub

    Public Sub Save_Preferences()
        ' Update has to come before Save, or the spreadsheet changes would miss the written file.
        _tableurGlobalSettings.Update()
        _xmlManager.Save()
    End Sub

    Public Sub Save_Repertoire(ByVal p_repertoire As String)
        Dim Local As Kernel.claXmlIniManager = _xmlManager
        With Local
            ' When the directory is unchanged, nothing is set or saved. Otherwise the cached
            ' value, the key and the file are all updated at once.
            If _RepLicence = p_repertoire Then
            Else
                _RepLicence = p_repertoire
                .SetValue(CLE_GLOBAL_SETTINGS, CLE_REPERTOIRES_LICENCES, p_repertoire)
                .Save()
            End If
        End With
    End Sub

End Class
