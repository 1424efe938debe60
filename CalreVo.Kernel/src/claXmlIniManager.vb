Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' Fichier XML de paramètres (sections et clés) dans le dossier global de l'utilisateur :
''' Environment.GetFolderPath(ApplicationData)\VolumeLicenceAdministration\UserGlobalSettings.xml
''' &lt;Settings&gt;&lt;Section Name="..."&gt;&lt;Key Name="..."&gt;valeur&lt;/Key&gt;&lt;/Section&gt;&lt;/Settings&gt;
''' </summary>
Public Class claXmlIniManager

    ''' <summary>
    ''' The settings file sits at
    ''' ApplicationData\VolumeLicenceAdministration\UserGlobalSettings.xml. The two constants
    ''' together give the folder and the file name under the user's ApplicationData folder.
    ''' </summary>
    Const DOSSIER_UTILISATEUR As String = "VolumeLicenceAdministration"
    Const FICHIER_GLOBAL As String = "UserGlobalSettings.xml"

    ''' <summary>
    ''' Both fields stay Nothing until Load_UserFolderGlobal or Init_UserFolderGlobal runs.
    ''' GetValue, SetValue and Save all need one of those two calls first.
    ''' </summary>
    Private _document As XDocument
    Private _chemin As String

    ''' <summary>Chemin du fichier de paramètres globaux de l'utilisateur</summary>
    Private Shared Function Path_UserFolderGlobal() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), DOSSIER_UTILISATEUR, FICHIER_GLOBAL)
    End Function

    ''' <summary>
    ''' A caller can test this first to choose between Load_UserFolderGlobal, which needs the file,
    ''' and Init_UserFolderGlobal, which creates it.
    ''' </summary>
    Friend Function Exists_UserFolderGlobal() As Boolean
        Return File.Exists(Path_UserFolderGlobal())
    End Function

    ''' <summary>Charge le fichier de paramètres de l'utilisateur ; lève une exception s'il n'existe pas</summary>
    Public Sub Load_UserFolderGlobal()
        _chemin = Path_UserFolderGlobal()
        ' XDocument.Load throws if the file or its folder is missing, and throws XmlException if
        ' the content is not well-formed XML.
        _document = XDocument.Load(_chemin)
    End Sub

    ''' <summary>Crée le fichier de paramètres de l'utilisateur (vide)</summary>
    Public Sub Init_UserFolderGlobal()
        _chemin = Path_UserFolderGlobal()
        ' This replaces any existing file with an empty Settings root, so every stored section is
        ' lost.
        _document = New XDocument(New XElement("Settings"))
        Save()
    End Sub

    Public Function GetValue(ByVal p_Section As String, ByVal p_Cle As String, ByVal p_Defaut As String) As String
        Dim l_cle As XElement = Trouver_Cle(p_Section, p_Cle, False)
        ' Only a missing section or key yields p_Defaut. A key that exists with empty text returns
        ' "".
        If l_cle Is Nothing Then Return p_Defaut
        Return l_cle.Value
    End Function

    Public Sub SetValue(ByVal p_Section As String, ByVal p_Cle As String, ByVal p_Valeur As String)
        ' A Nothing value is stored as "". The change stays in memory until Save is called.
        Trouver_Cle(p_Section, p_Cle, True).Value = If(p_Valeur, "")
    End Sub

    ''' <summary>Enregistre le fichier de paramètres</summary>
    Public Sub Save()
        ' On the first save this creates the VolumeLicenceAdministration folder. It does nothing
        ' if the folder already exists.
        Directory.CreateDirectory(Path.GetDirectoryName(_chemin))
        _document.Save(_chemin)
    End Sub

    Private Function Trouver_Cle(ByVal p_Section As String, ByVal p_Cle As String, ByVal p_Creer As Boolean) As XElement
        ' The first section whose Name matches wins, and later duplicates are never read. A
        ' section with no Name attribute gives Nothing, which VB compares equal to an empty
        ' p_Section.
        Dim l_section As XElement = _document.Root.Elements("Section").FirstOrDefault(Function(s) CStr(s.Attribute("Name")) = p_Section)
        If l_section Is Nothing Then
            If Not p_Creer Then Return Nothing
            l_section = New XElement("Section", New XAttribute("Name", p_Section))
            _document.Root.Add(l_section)
        End If
        Dim l_cle As XElement = l_section.Elements("Key").FirstOrDefault(Function(k) CStr(k.Attribute("Name")) = p_Cle)
        ' A new section or key is appended at the end and given no value here. SetValue assigns
        ' the value right after.
        If l_cle Is Nothing AndAlso p_Creer Then
            l_cle = New XElement("Key", New XAttribute("Name", p_Cle))
            l_section.Add(l_cle)
        End If
        Return l_cle
    End Function

End Class
