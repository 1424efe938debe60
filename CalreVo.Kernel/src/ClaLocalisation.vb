Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' Gestion de la multilangue : langue de l'utilisateur et tables de textes XML enregistrées par identifiant.
''' Une table est une ressource XML incorporée dans un assembly :
''' &lt;Texts&gt; &lt;Text Key="clé"&gt;texte&lt;/Text&gt; &lt;Section Name="écran"&gt;&lt;Text Key="élément"&gt;texte&lt;/Text&gt;&lt;/Section&gt; &lt;/Texts&gt;
''' </summary>
Public Class ClaLocalisation

    Const LANGUE_DEFAUT As String = "fr-FR"
    Const SECTION_PREFERENCES As String = "preferences"
    Const CLE_LANGUE As String = "Language"
    Const SECTION_MESSAGES As String = "Messages"

    Private _language As String = LANGUE_DEFAUT
    Private ReadOnly _tables As New Dictionary(Of Integer, List(Of XElement))

    ''' <summary>Langue courante (nom de culture, ex. "fr-FR")</summary>
    Public ReadOnly Property Language() As String
        Get
            Return _language
        End Get
    End Property

    ''' <summary>Lit la langue commune dans les paramètres de l'utilisateur (fr-FR par défaut)</summary>
    Public Sub ReadCommonLanguage()
        _language = Lire_Langue()
    End Sub

    ''' <summary>Lit la langue dans les paramètres de l'utilisateur (fr-FR par défaut)</summary>
    Public Sub ReadLanguage()
        _language = Lire_Langue()
    End Sub

    Private Function Lire_Langue() As String
        Dim l_ini As New claXmlIniManager
        Dim l_langue As String = ""
        If l_ini.Exists_UserFolderGlobal() Then
            l_ini.Load_UserFolderGlobal()
            l_langue = l_ini.GetValue(SECTION_PREFERENCES, CLE_LANGUE, "")
        End If
        If String.IsNullOrWhiteSpace(l_langue) Then l_langue = LANGUE_DEFAUT
        Return l_langue.Trim
    End Function

    ''' <summary>Enregistre sous l'identifiant p_IdRes la table de textes XML incorporée nommée p_Ressource
    ''' (à défaut, celle dont le nom se termine par p_Nom) trouvée dans les assemblies</summary>
    Public Sub AddRessource(ByVal p_IdRes As Integer, ByVal p_Nom As String, ByVal p_Ressource As String, ByVal p_Assemblies() As Assembly)
        Dim l_table As XElement = Nothing

        For Each l_suffixe As Boolean In New Boolean() {False, True}
            For Each l_assembly As Assembly In p_Assemblies
                If l_assembly.IsDynamic Then Continue For
                For Each l_nom As String In l_assembly.GetManifestResourceNames()
                    If (Not l_suffixe AndAlso String.Equals(l_nom, p_Ressource, StringComparison.OrdinalIgnoreCase)) _
                       OrElse (l_suffixe AndAlso Not String.IsNullOrEmpty(p_Nom) AndAlso l_nom.EndsWith("." & p_Nom, StringComparison.OrdinalIgnoreCase)) Then
                        Using l_flux As Stream = l_assembly.GetManifestResourceStream(l_nom)
                            l_table = XDocument.Load(l_flux).Root
                        End Using
                        Exit For
                    End If
                Next
                If l_table IsNot Nothing Then Exit For
            Next
            If l_table IsNot Nothing Then Exit For
        Next

        If l_table Is Nothing Then Exit Sub
        If Not _tables.ContainsKey(p_IdRes) Then _tables.Add(p_IdRes, New List(Of XElement))
        _tables(p_IdRes).Add(l_table)
    End Sub

    ''' <summary>Texte de la clé p_Cle (ou de l'élément p_Cle de l'écran p_Section), sinon rien</summary>
    Public Function GetText(ByVal p_IdRes As Integer, ByVal p_Cle As String) As String
        Return GetText(p_IdRes, p_Cle, "")
    End Function

    ''' <summary>Texte de la clé p_Cle, sinon p_Defaut ; {0}, {1}... sont remplacés par les arguments.
    ''' Les appels de la forme (écran, élément) trouvent l'élément p_Defaut de la section p_Cle.</summary>
    Public Function GetText(ByVal p_IdRes As Integer, ByVal p_Cle As String, ByVal p_Defaut As String, ByVal ParamArray p_Arguments() As Object) As String
        Dim l_texte As String = Nothing

        If Not String.IsNullOrEmpty(p_Cle) Then
            l_texte = Chercher(p_IdRes, Nothing, p_Cle)
            If l_texte Is Nothing AndAlso Not String.IsNullOrEmpty(p_Defaut) Then l_texte = Chercher(p_IdRes, p_Cle, p_Defaut)
        End If
        If l_texte Is Nothing Then l_texte = If(p_Defaut, "")

        Return Remplir(l_texte, p_Arguments)
    End Function

    ''' <summary>Clés numériques (textes masqués) : aucun texte, sinon le texte par défaut donné</summary>
    Public Function GetText(ByVal p_IdRes As Integer, ByVal p_Cle As Integer, ByVal p_Cle2 As Integer, Optional ByVal p_Defaut As String = "") As String
        Return If(p_Defaut, "")
    End Function

    ''' <summary>Clés numériques (textes masqués) : aucun texte</summary>
    Public Function GetText(ByVal p_IdRes As Integer, ByVal p_Cle As Integer, ByVal p_Cle2 As Integer, ByVal p_Arguments() As String) As String
        Return ""
    End Function

    ''' <summary>Message numéro p_Numero (section "Messages" des tables), sinon rien</summary>
    Public Function Message_Get(ByVal p_Numero As Integer) As String
        For Each l_id As Integer In _tables.Keys
            Dim l_texte As String = Chercher(l_id, SECTION_MESSAGES, p_Numero.ToString())
            If l_texte IsNot Nothing Then Return l_texte
        Next
        Return ""
    End Function

    Private Function Chercher(ByVal p_IdRes As Integer, ByVal p_Section As String, ByVal p_Cle As String) As String
        If Not _tables.ContainsKey(p_IdRes) Then Return Nothing
        For Each l_table As XElement In _tables(p_IdRes)
            Dim l_parent As XElement = l_table
            If p_Section IsNot Nothing Then
                l_parent = l_table.Elements("Section").FirstOrDefault(Function(s) CStr(s.Attribute("Name")) = p_Section)
                If l_parent Is Nothing Then Continue For
            End If
            Dim l_element As XElement = l_parent.Elements("Text").FirstOrDefault(Function(t) CStr(t.Attribute("Key")) = p_Cle)
            If l_element IsNot Nothing Then Return l_element.Value
        Next
        Return Nothing
    End Function

    Private Shared Function Remplir(ByVal p_Texte As String, ByVal p_Arguments() As Object) As String
        If p_Arguments Is Nothing OrElse p_Arguments.Length = 0 Then Return p_Texte
        Return System.Text.RegularExpressions.Regex.Replace(p_Texte, "\{(\d+)\}",
            Function(m)
                Dim l_index As Integer = CInt(m.Groups(1).Value)
                If l_index < p_Arguments.Length AndAlso p_Arguments(l_index) IsNot Nothing Then Return p_Arguments(l_index).ToString()
                Return ""
            End Function)
    End Function

End Class
