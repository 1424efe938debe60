Imports System.IO
Imports System.Windows.Forms
Imports CalreVo.Controls
Imports CalreVo.Kernel
Imports Volume_Licence_Administration
Imports Xunit

' L'historique des connexions (frmHistoriqueConnexions) ouvert comme la fenêtre d'une licence l'ouvre, sur un journal de
' 1005 connexions, et la fenêtre de progression de son export.
Public Class HistoryAndProgressTests
    Implements IDisposable

    Private ReadOnly m_Repertoire As String = Path.Combine(Path.GetTempPath(), "history_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly m_Bag As New LicenceBag

    Public Sub New()
        Directory.CreateDirectory(m_Repertoire)
        m_Bag.UserGlobalSettings.Load(m_Bag.Local.Language)
        m_Bag.LicenceManager.Charger_Licences_Serveur(m_Repertoire)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Repertoire, True)
    End Sub

    ' Licence écrite par le Kernel avec son journal, ouverte dans l'historique (sans utilisateur choisi) ; p_Pendant s'y
    ' joue, les fenêtres qu'il ouvre reçoivent p_Reponses, puis l'historique se ferme
    Private Sub Historique(ByVal p_Pendant As Action(Of frmHistoriqueConnexions), ByVal ParamArray p_Reponses() As Action(Of Form))
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Initialiser_Nouvelle_Licence()
        l_Licence.Nom_Produit = "Produit" : l_Licence.LIC_IL = 3 : l_Licence.LIC_VL = 1 : l_Licence.LIC_NC = 7
        Assert.True(m_Bag.LicenceManager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        File.WriteAllLines(Path.ChangeExtension(l_Licence.Path_SLN, ".cnx"), Enumerable.Range(1, 1005).Select(
            Function(i) String.Format("2024-01-01 08:00:00{0}u{1}{0}PC1{0}{2}{0}user{3}{0}00-11{0}SRV", vbTab, i, l_Licence.Path_SLN, i Mod 3)))
        Using l_Form As New frmHistoriqueConnexions
            l_Form.Formulaire_Charger(m_Bag, m_Bag.LicenceManager.Charger_Fichier_Licence(l_Licence.Path_SLN), "", "", False)
            Avec_Reponses(Sub() l_Form.ShowDialog(), {Puis(Sub(f) p_Pendant(l_Form), Sub(f) f.Close())}.Concat(p_Reponses).ToArray)
        End Using
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal p_Nom As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal p_Display As IntPtr, ByVal p_Nom As String, ByVal p_Existant As Boolean) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal p_Display As IntPtr) As IntPtr
    Private Declare Function XChangeProperty Lib "libX11.so.6" (ByVal p_Display As IntPtr, ByVal p_Fenetre As IntPtr, ByVal p_Propriete As IntPtr, ByVal p_Type As IntPtr,
                                                                ByVal p_Format As Integer, ByVal p_Mode As Integer, ByRef p_Valeur As IntPtr, ByVal p_Nombre As Integer) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal p_Display As IntPtr) As Integer

    ' Fenêtre active telle qu'un gestionnaire de fenêtres la publie (_NET_ACTIVE_WINDOW de la racine, que Mono lit)
    Private Shared Sub Fenetre_Active(ByVal p_Handle As IntPtr)
        Dim l_X As IntPtr = XOpenDisplay(IntPtr.Zero)
        XChangeProperty(l_X, XDefaultRootWindow(l_X), XInternAtom(l_X, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, p_Handle, 1)
        XCloseDisplay(l_X)
    End Sub

    ' Sous un gestionnaire de fenêtres, la fenêtre qui exporte peut être encore l'active quand l'export finit : la fenêtre
    ' de progression se ferme quand même
    <Fact>
    Public Sub Export_ferme_la_progression_quand_la_fenetre_qui_exporte_est_active()
        Dim l_Ouverte As Boolean = True
        Historique(Sub(f)
                       Fenetre_Active(f.Handle)
                       Try
                           Membre(Of Button)(f, "ExportButton").PerformClick()
                           Dim l_Fin As Date = Now.AddSeconds(5)
                           While m_Bag.Progression.FormProgression IsNot Nothing AndAlso Now < l_Fin
                               Application.DoEvents()
                           End While
                           l_Ouverte = m_Bag.Progression.FormProgression IsNot Nothing
                       Finally
                           Fenetre_Active(IntPtr.Zero)
                           m_Bag.Progression.Stop()
                       End Try
                   End Sub)
        Assert.False(l_Ouverte)
    End Sub

    ' La purge garde les 1000 connexions les plus récentes, montrées d'abord comme à l'ouverture
    <Fact>
    Public Sub Purge_garde_les_connexions_les_plus_recentes_d_abord()
        Dim l_Premiere As Integer
        Historique(Sub(f)
                       Membre(Of Button)(f, "PurgeButton").PerformClick()
                       l_Premiere = CInt(Membre(Of DataView)(f, "mview")(0)("ID"))
                   End Sub, Repondre(DialogResult.Yes), Repondre(DialogResult.OK))
        Assert.Equal(1000, l_Premiere)
    End Sub

    ' L'export (la fenêtre de progression désactive l'historique) laisse à la barre de filtre ses cases et leur texte
    <Fact>
    Public Sub Barre_de_filtre_garde_son_texte_et_filtre_encore_apres_l_export()
        Historique(Sub(f)
                       Dim l_Barre As VSDataGridFilterBar = Membre(Of VSDataGridFilterBar)(f, "FilterBar")
                       l_Barre.SetFilterText(3, "user1")
                       l_Barre.BuildFilter()
                       Membre(Of Button)(f, "ExportButton").PerformClick()
                       Assert.Equal("user1", l_Barre(3))

                       l_Barre.SetFilterText(3, "user2")
                       l_Barre.BuildFilter()
                       Assert.Equal(335, Membre(Of DataView)(f, "mview").Count)
                   End Sub)
    End Sub

End Class
