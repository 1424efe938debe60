Imports System.IO

''' <summary>Accès au système de fichiers</summary>
Public Class ClaFileSystemManager

    ''' <summary>Donne le nom réseau (UNC) d'un répertoire. Sans réseau Windows ici : un chemin UNC, ou un
    ''' répertoire local existant, est son propre nom réseau (chemin complet) ; un répertoire absent échoue.</summary>
    ''' <returns>False si le répertoire n'a pas de nom réseau (p_UNC vide)</returns>
    Public Function TryConvertToUNC(ByVal p_Chemin As String, ByRef p_UNC As String) As Boolean
        p_UNC = ""
        If String.IsNullOrWhiteSpace(p_Chemin) Then Return False

        If p_Chemin.StartsWith("\\") OrElse p_Chemin.StartsWith("//") Then
            p_UNC = p_Chemin
            Return True
        End If

        If Not Directory.Exists(p_Chemin) Then Return False

        p_UNC = Path.GetFullPath(p_Chemin)
        Return True
    End Function

End Class
