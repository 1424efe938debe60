Imports System.IO
Imports CalreVo.Kernel
Imports Volume_Licence_Administration
Imports Xunit

' Kernel texts, user settings and progress window, as the program uses them.
' The user's settings folder (XDG_CONFIG_HOME on Mono) points to a temporary folder.
Public Class KernelRestTests
    Implements IDisposable

    Private ReadOnly m_Repertoire As String = Path.Combine(Path.GetTempPath(), "kernel_rest_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The previous XDG_CONFIG_HOME is kept so Dispose can restore it; the variable is
    ''' process-wide, so until then anything else running in the process also writes its settings
    ''' under the temporary folder.
    ''' </summary>
    Private ReadOnly m_Xdg As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Directory.CreateDirectory(m_Repertoire)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(m_Repertoire, "config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_Xdg)
        Directory.Delete(m_Repertoire, True)
    End Sub

    <Fact>
    Public Sub GetText_texte_d_une_table_enregistree_sinon_defaut_avec_arguments()
        Dim l_Bag As New LicenceBag
        ' Text table 0 is filled from the embedded resource, which is searched among all loaded
        ' assemblies.
        l_Bag.Local.AddRessource(0, "KernelRestTexts.XML", "Tests.KernelRestTexts.XML", AppDomain.CurrentDomain.GetAssemblies())

        ' The table text puts the second argument before the first.
        Assert.Equal("Texte de la table : b, a", l_Bag.Local.GetText(0, "Test_Cle", "défaut", "a", "b"))
        Assert.Equal("Titre de l'écran", l_Bag.Local.GetText(0, "Test_Ecran", "Titre"))
        ' The key is absent, so the default format is used: {0} gets the empty string, {1} gets
        ' 1.2, and {2} has no argument and comes out empty.
        Assert.Equal(" 1.2 va mettre à jour ver. .", l_Bag.Local.GetText(0, "¤absente", "{0} {1} va mettre à jour ver. {2}.", "", "1.2"))
        ' An absent numeric key with a numeric default gives an empty string.
        Assert.Equal("", l_Bag.Local.GetText(0, 12038, 5507))
    End Sub

    <Fact>
    Public Sub Parametres_utilisateur_survivent_a_l_enregistrement_et_au_rechargement()
        Dim l_Settings As New claUserGlobalSettings
        l_Settings.Load("fr-FR")
        l_Settings.Tableur.Logiciel = eVSLogicielTableur.OpenOffice_Calc
        l_Settings.Set_Language("en-US")
        l_Settings.Save_Preferences()
        l_Settings.Save_Repertoire(m_Repertoire)

        Dim l_Relu As New claUserGlobalSettings
        l_Relu.Load("en-US")
        Dim l_Local As New ClaLocalisation
        ' A new ClaLocalisation reads back the language saved by Set_Language and
        ' Save_Preferences.
        l_Local.ReadLanguage()

        Assert.Equal(m_Repertoire, l_Relu.Repertoire_Licence)
        Assert.Equal(eVSLogicielTableur.xlsOpenOffice, l_Relu.Tableur.Logiciel)
        Assert.Equal("en-US", l_Local.Language)
    End Sub

    <Fact>
    Public Sub Progression_Start_rend_la_main_une_fois_la_fenetre_affichee_et_Stop_la_ferme()
        Using l_Progression As New claProgression
            l_Progression.Titre = "Export"
            ' Start runs on a pool thread; Wait returns False after 15 seconds, which fails the
            ' test instead of hanging it.
            Assert.True(Task.Run(Sub() l_Progression.Start()).Wait(15000))
            Assert.True(l_Progression.Visible)
            Assert.False(l_Progression.ArretDemande)

            l_Progression.Stop()
            ' Stop closes the window asynchronously, so FormProgression is polled every 50 ms for
            ' up to 10 seconds.
            Dim l_Fin As Date = Now.AddSeconds(10)
            While l_Progression.FormProgression IsNot Nothing AndAlso Now < l_Fin
                Threading.Thread.Sleep(50)
            End While
            Assert.Null(l_Progression.FormProgression)
        End Using
    End Sub

End Class
