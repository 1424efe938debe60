''' <summary>Message ouvert dans le client de messagerie (MAPI) du poste ; ici remis au client de
''' remplacement Stubs.MapiMailClient, qui dépose le message en fichier .eml</summary>
Public Class claMailMAPI

    Private ReadOnly _destinataires As New List(Of String)
    Private ReadOnly _piecesJointes As New List(Of String)
    Private _derniereErreur As String = ""

    Public Sub AddRecipientTo(ByVal p_Destinataire As String)
        _destinataires.Add(p_Destinataire)
    End Sub

    Public Sub AddAttachment(ByVal p_Fichier As String)
        _piecesJointes.Add(p_Fichier)
    End Sub

    ''' <summary>Remet le message au client de messagerie pour que l'utilisateur le complète et l'envoie</summary>
    ''' <returns>Code MAPI : 0 succès, 1 annulé par l'utilisateur, plus de 1 erreur (voir GetLastError)</returns>
    Public Function SendMailPopup(ByVal p_Sujet As String, ByVal p_Texte As String, ByVal p_Attendre As Boolean) As Integer
        Return Stubs.MapiMailClient.SendMail(p_Sujet, p_Texte, _destinataires, _piecesJointes, _derniereErreur)
    End Function

    ''' <summary>Texte de la dernière erreur ("" si aucune)</summary>
    Public Function GetLastError() As String
        Return _derniereErreur
    End Function

End Class
