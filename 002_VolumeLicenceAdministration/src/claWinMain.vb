' Starts the application from a shared LicenceBag. Initialiser_Application caches the bag's
' localisation and user settings, then checks the environment. It returns False when the running
' assembly's name differs from NOM_PRODUIT, after showing a critical message. OnApplicationError
' handles UI-thread exceptions by displaying their message.
Imports CalreVo

Public Class claWinMain
    Private _bag As LicenceBag
    Private _user_global_settings As claUserGlobalSettings
    Private _local As Kernel.ClaLocalisation

    Public Function Initialiser_Application(ByVal p_Bag As LicenceBag) As Boolean
        _bag = p_Bag

        _local = _bag.Local
        _user_global_settings = _bag.UserGlobalSettings

        If Not v_controler_environment_application() Then
            Initialiser_Application = False
            Exit Function
        End If

        Return True
    End Function

    Private Function v_controler_environment_application() As Boolean
        ' The match is exact, so an assembly renamed to "VLA" stops startup.
        If My.Application.Info.AssemblyName <> Volume_Licence_Administration.claGlobalInfo.NOM_PRODUIT Then
            MsgBox("Impossible de démarrer !" & vbCrLf & "Les programmes ne sont pas cohérents !", MsgBoxStyle.Critical, Volume_Licence_Administration.claGlobalInfo.NOM_PRODUIT)
            Return False
        End If

        Return True
    End Function

    ''' <summary>Erreur non traitée du thread de l'interface</summary>
    Public Sub OnApplicationError(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        MsgBox(e.Exception.Message, MsgBoxStyle.Critical, Volume_Licence_Administration.claGlobalInfo.NOM_PRODUIT)
    End Sub
End Class
