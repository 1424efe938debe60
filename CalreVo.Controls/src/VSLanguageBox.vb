Imports System.Windows.Forms
Imports System.String
Imports System.Environment
Imports System.Globalization
Imports System.Resources
Imports System.Threading.Thread

Public Class VSLanguageBox : Inherits VSComboBox

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Supprime tous les éléments de la combo et remet à jour les éléments fournis 
    ''' par les fichiers .resources.dll présents dans les sous-répertoires du répertoire principal de l'application.
    ''' Dans cette méthode, à la différence d'une méthode standard de Remplissage,
    ''' il n'y a pas besoin d'avoir préalablement une connexion ouverte, puisque les données sont fixes.
    ''' </summary>
    ''' <param name="p_SelectedKey">Si spécifiée, force la sélection de cette clef.</param>
    Public Sub Fill(Optional ByVal p_SelectedKey As String = "fr")

        Dim alCultureFolder As New ArrayList 'collection des sous-répertoires trouvés dans le répertoire principal
        Items.Clear()
        ' French is added by hand as the base language, before any folder is scanned.
        Me.AddKey(fm_GetLibelle("fr"), "fr") 'la langue de base est le français. On la met manuellement dans la liste.
        Dim sName As String = Application.ProductName & ".resources.dll"
        Dim sDirectory As String = Application.StartupPath & "\"
        Dim sLang As String
        ' Récupération des directories
        sLang = Dir(sDirectory, FileAttribute.Directory)
        Do While sLang <> ""
            ' Dir with the directory attribute also returns files, so each entry is checked to be
            ' a folder.
            If (GetAttr(sDirectory & sLang) And FileAttribute.Directory) = FileAttribute.Directory Then
                alCultureFolder.Add(sLang)
            End If
            sLang = Dir()   ' Get next entry.
        Loop
        Dim sFile As String
        For Each s As Object In alCultureFolder
            sFile = sDirectory & s & "\" & sName
            ' A folder counts as a language only if it holds the ProductName.resources.dll file.
            If Dir(sFile, vbNormal) = "" Then Continue For
            AddKey(fm_GetLibelle(s), s)
        Next
        ' "fr" stays selected when p_SelectedKey is blank or only spaces.
        Me.SelectedKey = "fr" 'sélection par défaut
        ' Si vous voulez forcer la sélection d'un code, c'est ici que vous le faites
        If p_SelectedKey.Trim.Length > 0 Then Me.SelectedKey = p_SelectedKey
    End Sub

    ''' <summary>
    ''' Renvoi le libellé correspondant à un code culture fourni.
    ''' </summary>
    ''' <param name="p_Code">Code culture</param>
    Private Function fm_GetLibelle(ByVal p_Code As String) As String
        Select Case p_Code
            Case "fr" : Return "Français"
            Case "en" : Return "English"
            Case "es" : Return "Espanol"
            Case "de" : Return "Deutsch"
            Case Else
                ' A code that .NET does not know as a culture makes the constructor throw, and the
                ' folder name is then shown unchanged.
                Try
                    Dim oCulture As New CultureInfo(p_Code) 'code trouvable dans les cultures .NET
                    Return oCulture.DisplayName
                Catch
                    Return p_Code 'code non trouvable dans la mémoire des cultures .NET
                End Try
        End Select
    End Function

End Class
