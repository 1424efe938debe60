''' <summary>Informations sur le poste et son environnement pour une demande de licence</summary>
Public Class claEnvInfos

    Private _infosText As String = ""

    ''' <summary>Texte des informations du poste (construit par Construire_Infos_Demande_Licence)</summary>
    Public ReadOnly Property InfosText() As String
        Get
            Return _infosText
        End Get
    End Property

    ''' <summary>Construit le texte du poste joint à une demande de licence : machine, utilisateur, système, framework, répertoire des licences</summary>
    Public Sub Construire_Infos_Demande_Licence(ByVal p_LicenceManager As claLicenceManagerServeurLN)
        Dim l_texte As String = ""

        StringTools.ConcatNewLine(l_texte, "Machine : " & Environment.MachineName)
        StringTools.ConcatNewLine(l_texte, "Utilisateur : " & Environment.UserName)
        StringTools.ConcatNewLine(l_texte, "Domaine : " & Environment.UserDomainName)
        StringTools.ConcatNewLine(l_texte, "Système : " & Environment.OSVersion.VersionString & If(Environment.Is64BitOperatingSystem, " (64 bits)", " (32 bits)"))
        StringTools.ConcatNewLine(l_texte, "Framework : " & Environment.Version.ToString() & If(Type.GetType("Mono.Runtime") IsNot Nothing, " (Mono)", ""))
        StringTools.ConcatNewLine(l_texte, "Langue : " & Globalization.CultureInfo.CurrentUICulture.Name)
        If p_LicenceManager IsNot Nothing Then
            StringTools.ConcatNewLine(l_texte, "Répertoire des licences : " & p_LicenceManager.Path_Repertoire_Serveur)
        End If

        _infosText = l_texte & vbNewLine
    End Sub

End Class
