' Stand-in for the software publisher's activation-key scheme (decoding and checking the activation keys
' of named licences, and computing the workstation code that a key is issued for). That scheme is not
' available here, so this stand-in REFUSES EVERY KEY: no key is ever valid and a refused key grants
' nothing (no product, no user quota, no option). The workstation code is computed from the machine name.

Imports System.Security.Cryptography
Imports System.Text

Namespace Stubs

    ''' <summary>Result of the decoding of one activation key.</summary>
    Public Class ActivationKeyDecoding
        Public Valide As Boolean
        Public Code_Erreur As String = ""
        Public Message_Erreur As String = ""
        Public Texte_Statut As String = ""
        Public IL As Integer
        Public VL As Integer
        Public NC As Integer
        Public CRCE As String = ""
        Public OPT As String = "0"
        Public NU As Integer
        Public Temporaire As Boolean
        Public DL_Date As Date = Date.MinValue
    End Class

    Public NotInheritable Class ActivationKeyScheme

        Private Const CODE_CLE_REFUSEE As String = "CA_REFUSEE"

        Private Const BASE32 As String = "0123456789ABCDEFGHJKMNPQRSTVWXYZ" ' the alphabet of the program's keys

        Private Sub New()
        End Sub

        ''' <summary>Decodes an activation key (part 1 or 2) for a workstation code: always refused.</summary>
        Public Shared Function Decoder(ByVal cle As String, ByVal partie As Integer, ByVal codePoste As String) As ActivationKeyDecoding
            Dim l_Resultat As New ActivationKeyDecoding
            l_Resultat.Valide = False
            l_Resultat.Code_Erreur = CODE_CLE_REFUSEE
            l_Resultat.Message_Erreur = String.Format("Clé d'activation (partie {0}) refusée : le procédé de clés d'activation de l'éditeur n'est pas disponible, aucune clé n'est acceptée.", partie)
            l_Resultat.Texte_Statut = "Refusée (procédé de clés de l'éditeur non disponible)"
            Return l_Resultat
        End Function

        ''' <summary>Workstation code: six dash-separated groups of base-32 characters (2, then 4 each, as wide as the key dialog's boxes) computed from the machine name.</summary>
        Public Shared Function Code_Poste(ByVal machineName As String) As String
            Dim l_Hash As Byte()
            Using l_Sha As SHA1 = SHA1.Create()
                l_Hash = l_Sha.ComputeHash(Encoding.UTF8.GetBytes(If(machineName, "").Trim.ToUpperInvariant))
            End Using
            Dim l_Texte As New StringBuilder
            ' 5 bits per character, 22 characters
            For i As Integer = 0 To 21
                Dim l_Bit As Integer = i * 5
                Dim l_Valeur As Integer = ((CInt(l_Hash(l_Bit \ 8)) << 8) Or l_Hash(l_Bit \ 8 + 1)) >> (11 - (l_Bit Mod 8)) And 31
                If i >= 2 AndAlso (i - 2) Mod 4 = 0 Then l_Texte.Append("-"c)
                l_Texte.Append(BASE32(l_Valeur))
            Next
            Return l_Texte.ToString
        End Function

    End Class

End Namespace
