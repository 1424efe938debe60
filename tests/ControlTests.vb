Imports System.Reflection
Imports System.Windows.Forms
Imports CalreVo.Controls
Imports Xunit

' The controls of CalreVo.Controls at their jobs, each hosted in a form shown under Xvfb and used
' through its window messages as the keyboard and the mouse use it.
Public Class ControlTests
    Implements IDisposable

    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(700, 400)}
    Private ReadOnly m_Autre As New Button With {.Bounds = New Rectangle(600, 370, 80, 24)}

    Public Sub New()
        m_Form.Controls.Add(m_Autre)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

#Region " Outils "

    Private Function Heberger(Of T As Control)(ByVal p_Ctl As T, Optional ByVal p_Hauteur As Integer = 22) As T
        p_Ctl.SetBounds(10, 10 + 30 * (m_Form.Controls.Count - 1), 420, p_Hauteur)
        m_Form.Controls.Add(p_Ctl)
        If Not m_Form.Visible Then m_Form.Show()
        Application.DoEvents()
        Return p_Ctl
    End Function

    Private Shared Sub Message(ByVal p_Ctl As Control, ByVal p_Msg As Integer, ByVal p_WParam As Integer, ByVal p_LParam As Integer)
        Dim l_WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        l_WndProc.Invoke(p_Ctl, New Object() {System.Windows.Forms.Message.Create(p_Ctl.Handle, p_Msg, New IntPtr(p_WParam), New IntPtr(p_LParam))})
        Application.DoEvents()
    End Sub

    ' Frappe au clavier dans le contrôle qui a le focus : touche puis caractère
    Private Shared Sub Taper(ByVal p_Ctl As Control, ByVal p_Texte As String)
        p_Ctl.Focus()
        For Each l_Car As Char In p_Texte
            Message(p_Ctl, &H100, AscW(Char.ToUpper(l_Car)), 0)
            Message(p_Ctl, &H102, AscW(l_Car), 0)
        Next
    End Sub

    Private Shared Sub Touche(ByVal p_Ctl As Control, ByVal p_Touche As Keys)
        Message(p_Ctl, &H100, p_Touche, 0)
    End Sub

    Private Shared Sub Cliquer(ByVal p_Ctl As Control, ByVal p_X As Integer, ByVal p_Y As Integer)
        Message(p_Ctl, &H201, 1, (p_Y << 16) Or p_X)
        Message(p_Ctl, &H202, 0, (p_Y << 16) Or p_X)
    End Sub

    ' Le focus part vers un autre contrôle : la boîte valide sa saisie
    Private Sub Quitter()
        m_Autre.Focus()
        Application.DoEvents()
    End Sub

    ' Lance p_Action ; la première fenêtre modale qui s'ouvre reçoit p_Pendant puis se ferme avec
    ' p_Resultat. Rend son message (boîte de message de Mono) ou son titre.
    Private Function Modale(ByVal p_Action As Action, Optional ByVal p_Pendant As Action(Of Form) = Nothing,
                            Optional ByVal p_Resultat As DialogResult = DialogResult.OK) As String
        Dim l_Texte As String = Nothing
        Dim l_Timer As New Timer With {.Interval = 100}
        AddHandler l_Timer.Tick,
            Sub()
                For Each l_Form As Form In Application.OpenForms
                    If l_Form IsNot m_Form AndAlso l_Form.Modal Then
                        l_Timer.Stop()
                        Dim l_Msg As FieldInfo = l_Form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        l_Texte = If(l_Msg Is Nothing, l_Form.Text, CStr(l_Msg.GetValue(l_Form)))
                        If p_Pendant IsNot Nothing Then p_Pendant(l_Form)
                        l_Form.DialogResult = p_Resultat
                        Exit For
                    End If
                Next
            End Sub
        l_Timer.Start()
        p_Action()
        l_Timer.Dispose()
        Return l_Texte
    End Function


    Private Shared Function Champ(ByVal p_Objet As Object, ByVal p_Nom As String) As Object
        Return p_Objet.GetType().GetField(p_Nom, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(p_Objet)
    End Function

    Private Shared Function Boite(ByVal p_Ctl As Control, Optional ByVal p_Rang As Integer = 0) As TextBox
        Return p_Ctl.Controls.OfType(Of TextBox)().OrderBy(Function(t) t.Left).ElementAt(p_Rang)
    End Function

#End Region

#Region " Boîtes de saisie "

    <Fact>
    Public Sub VSTextBox_saisie_entiere_filtree_validee_et_transmise_puis_bouton()
        Dim l_Box As VSTextBox = Heberger(New VSTextBox With {.BoxDataType = eTextBoxDataType.Integer, .MinValue = 1, .MaxValue = 200,
                                                             .RightUnit = "kg", .LabelText = "Poids", .BoxLeft = 100, .RbtnVisible = True})
        Dim l_Valeur As Object = Nothing, l_Clic As Integer
        AddHandler l_Box.ValidatingValue, Sub(s, e) l_Valeur = e.Value
        AddHandler l_Box.RightButtonClick, Sub(s, e) l_Clic += 1

        Taper(l_Box.Controls(0), "12a3")
        Assert.Equal("123", l_Box.Controls(0).Text)
        Quitter()
        Assert.Equal(123L, l_Valeur)
        Assert.Equal("123", l_Box.BoxText)
        Assert.Equal("123 kg ", l_Box.Controls(0).Text)

        l_Box.Controls(0).Focus()
        Cliquer(l_Box, l_Box.Controls(0).Right + 6, 10)
        Assert.Equal(1, l_Clic)
    End Sub

    <Fact>
    Public Sub VSTextBox_refuse_hors_bornes_et_cache_le_zero()
        Dim l_Box As VSTextBox = Heberger(New VSTextBox With {.BoxDataType = eTextBoxDataType.Integer, .MinValue = 1, .MaxValue = 200})
        l_Box.BoxText = "50"

        Dim l_Message As String = Modale(Sub()
                                             Taper(l_Box.Controls(0), "999")
                                             Quitter()
                                         End Sub)
        Assert.Contains("entre 1", l_Message)
        Assert.False(l_Box.DataEntryValidated)
        Assert.Equal("50", l_Box.BoxText)

        l_Box.BoxText = "0"
        Assert.Equal("", l_Box.Controls(0).Text)
        l_Box.ZeroValue = eTextBoxZero.ZeroYes
        l_Box.BoxText = "0"
        Assert.Equal("0 ", l_Box.Controls(0).Text)
    End Sub

    <Fact>
    Public Sub VSUniteTextBox_duree_saisie_en_minutes()
        Dim l_Box As VSUniteTextBox = Heberger(New VSUniteTextBox With {.LabelText = "Durée", .BoxLeft = 100})
        Taper(Boite(l_Box), "1h30")
        Quitter()
        Assert.Equal(90, l_Box.Valeur)
        Assert.Equal("1:30 ", Boite(l_Box).Text)
    End Sub

    <Fact>
    Public Sub VSDateTimeBox_date_saisie_puis_choisie_au_calendrier()
        Dim l_Box As VSDateTimeBox = Heberger(New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .CalButtonsVisible = True})
        Taper(Boite(l_Box), New Date(2024, 3, 15).ToString("d"))
        Taper(Boite(l_Box, 1), "9h30")
        Quitter()
        Assert.Equal(New Date(2024, 3, 15, 9, 30, 0), l_Box.BoxDate)

        Dim l_Bouton As Rectangle = CType(Champ(l_Box, "_DateBtnBounds"), Rectangle)
        Boite(l_Box).Focus()
        Modale(Sub() Cliquer(l_Box, l_Bouton.X + 2, l_Bouton.Y + 2),
               Sub(f) f.Controls.OfType(Of MonthCalendar)().First().SelectionStart = New Date(2024, 4, 2))
        Assert.Equal(New Date(2024, 4, 2, 9, 30, 0), l_Box.BoxDate)
    End Sub

    <Fact>
    Public Sub VSDateTimeBox_menu_des_heures_suit_les_plages()
        Dim l_Box As VSDateTimeBox = Heberger(New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .Creneau = 60})
        l_Box.AddPlage(New VSTimeSlot(New TimeSpan(8, 0, 0), New TimeSpan(10, 0, 0)))
        l_Box.AddPlage(New VSTimeSlot(New TimeSpan(14, 0, 0), New TimeSpan(15, 0, 0)))
        l_Box.BoxDate = New Date(2024, 3, 15, 9, 0, 0)
        Dim l_Bouton As Rectangle = CType(Champ(l_Box, "_TimeBtnBounds"), Rectangle)
        Boite(l_Box, 1).Focus()
        Cliquer(l_Box, l_Bouton.X + 2, l_Bouton.Y + 2)
        Dim l_Menu As ContextMenuStrip = CType(Champ(l_Box, "_cms_Heure"), ContextMenuStrip)
        Assert.Equal("08:00 09:00 10:00 - 14:00 15:00", String.Join(" ", l_Menu.Items.Cast(Of ToolStripItem).Select(Function(i) If(TypeOf i Is ToolStripSeparator, "-", i.Text))))
        l_Menu.Items(4).PerformClick()
        Application.DoEvents()
        Assert.Equal(New Date(2024, 3, 15, 14, 0, 0), l_Box.BoxDate)
    End Sub

    <Fact>
    Public Sub VSDurationBox_heures_et_minutes()
        Dim l_Box As VSDurationBox = Heberger(New VSDurationBox With {.LabelText = "Délai", .BoxDuration = 135})
        Dim l_Heures As NumericUpDown = l_Box.Controls.OfType(Of NumericUpDown)().OrderBy(Function(n) n.Left).First()
        Assert.Equal(2D, l_Heures.Value)
        l_Heures.Focus()
        l_Heures.Value = 3
        Quitter()
        Assert.Equal(195, l_Box.BoxDuration)
    End Sub

    <Fact>
    Public Sub VSPhoneTextBox_formate_selon_le_pays()
        Dim l_Pays As New DataTable()
        For Each l_Col As String In {"cod_pays", "lib_pays", "indicatif", "masque"}
            l_Pays.Columns.Add(l_Col)
        Next
        l_Pays.Columns.Add("nb_digits_min", GetType(Integer))
        l_Pays.Columns.Add("nb_digits_max", GetType(Integer))
        l_Pays.PrimaryKey = {l_Pays.Columns(0)}
        l_Pays.Rows.Add("FR", "France", "33", "(0)# ## ## ## ##", 9, 10)
        l_Pays.Rows.Add("CH", "Suisse", "41", "", 9, 9)
        Dim l_Box As VSPhoneTextBox = Heberger(New VSPhoneTextBox With {.CountryTable = l_Pays, .DefaultCountryCode = "FR"})
        Taper(Boite(l_Box), "0123456789")
        Quitter()
        Assert.Equal("+33 (0)1 23 45 67 89", l_Box.BoxText)
        l_Box.BoxText = "+41 22 555"
        Assert.Equal("+41 22 555", Boite(l_Box).Text)
    End Sub

    <Fact>
    Public Sub VSEmailTextBox_refuse_une_adresse_mal_formee()
        Dim l_Box As VSEmailTextBox = Heberger(New VSEmailTextBox)
        Taper(Boite(l_Box), "a@b.fr")
        Quitter()
        Assert.Equal("a@b.fr", l_Box.BoxText)
        Assert.Equal("Adresse email incorrecte.", Modale(Sub()
                                                             Taper(Boite(l_Box), "@@")
                                                             Quitter()
                                                         End Sub))
        Assert.False(l_Box.DataEntryValidated)
    End Sub

    <Fact>
    Public Sub VSFilterTextBox_construit_le_filtre_de_la_saisie()
        Dim l_Box As VSFilterTextBox = Heberger(New VSFilterTextBox With {.ColumnName = "Ville"})
        Taper(Boite(l_Box), "Par*")
        Quitter()
        Assert.True(l_Box.BuildFilter())
        Dim l_Villes As New DataTable()
        l_Villes.Columns.Add("Ville")
        l_Villes.Rows.Add("Paris") : l_Villes.Rows.Add("Lyon")
        Assert.Equal("Paris", l_Villes.Select(l_Box.Filter).Single()(0))

        l_Box.ColumnName = "Postes"
        l_Box.ColumnType = eFilterTextBoxColumnType.Integer
        l_Box.BoxText = "abc"
        Assert.False(l_Box.BuildFilter())
        Assert.Equal("abc (?)", l_Box.BoxText)
    End Sub

#End Region

End Class
