''' <summary>
''' The popup form a VsCodeLibellePicker opens to choose a code. It is configured through these
''' members before ShowDialog, and returns the chosen codes and labels.
''' </summary>
Public Interface IfrmPickerCodeLib
    Property FiltreGrille() As String
    Property ds_ListeCodes() As DataSet
    Property Nom_DataTable() As String
    Property Nom_Colonne_Code() As String
    Property Nom_Colonne_Libelle() As String
    Property Code_Initial() As String
    Property Options_Visible() As Boolean
    Property Titre() As String
    Property Location() As Point
    ReadOnly Property Code_Choisi() As String()
    ReadOnly Property Libelle_Choisi() As String()

    Sub Ajoute_Option(ByVal Code As Integer, ByVal Label As String, ByVal Etat As Boolean, ByVal Filtre As String, ByVal RelationFiltreLier As String, ByVal ColonneLier As String, ByVal FiltreLier As String)
    Sub Ajoute_Filtre_Code_Libelle(ByVal iCode As Integer, ByVal Libelle As String, ByVal NomChampCodeFiltrage As String, ByVal NomChampLibFiltrage As String, ByVal LibChampCodeFiltrage As String, ByVal LibChampLibelleFiltrage As String, ByVal ValeurCodeDefaut As String, ByVal ValeurLibelleDefaut As String, ByVal FiltreOptionnel As String)
    Sub Formulaire_Configurer()
    Sub Codes_Filtrer_Liste()
    Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
End Interface
