Imports System.Reflection
Imports System.Windows.Forms
Imports CalreVo.Controls
Imports Xunit

' The controls of CalreVo.Controls at their jobs, each hosted in a form shown under Xvfb and used
' through its window messages as the keyboard and the mouse use it.
Public Class ControlTests
    Implements IDisposable

    ''' <summary>
    ''' Each test drives one or more CalreVo.Controls controls on a 700 by 400 form owned by the
    ''' test instance. Heberger stacks each control down the form and shows it, then the test types,
    ''' clicks or sends window messages, and the assertions read back values, events, dialog answers
    ''' or pixels. Quitter moves focus to m_Autre, which is what makes a box validate its entry, so
    ''' checks of a converted value come after it. Ecran copies the screen while Rendu paints off
    ''' screen, and Encre counts dark pixels in either image.
    ''' </summary>
    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(700, 400)}
    ''' <summary>
    ''' This button is added first in New, so Heberger's Count - 1 starts at zero. Quitter focuses
    ''' it so the box under test loses focus and validates.
    ''' </summary>
    Private ReadOnly m_Autre As New Button With {.Bounds = New Rectangle(600, 370, 80, 24)}

    Public Sub New()
        m_Form.Controls.Add(m_Autre)
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so every test starts
    ''' on a fresh form, and the controls hosted on it are disposed with it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

#Region " Outils "

    ''' <summary>
    ''' Controls are stacked 30 pixels apart from y 10: with only m_Autre present, the first hosted
    ''' control lands at y 10 and the second at y 40, each 420 wide. The form is shown on the first
    ''' call only, and DoEvents lets the new control get its handle and paint before the test drives
    ''' it.
    ''' </summary>
    Private Function Heberger(Of T As Control)(ByVal p_Ctl As T, Optional ByVal p_Hauteur As Integer = 22) As T
        p_Ctl.SetBounds(10, 10 + 30 * (m_Form.Controls.Count - 1), 420, p_Hauteur)
        m_Form.Controls.Add(p_Ctl)
        If Not m_Form.Visible Then m_Form.Show()
        Application.DoEvents()
        Return p_Ctl
    End Function

    ' Le focus part vers un autre contrôle : la boîte valide sa saisie
    Private Sub Quitter()
        m_Autre.Focus()
        ' This processes the messages queued by the focus change, so the box's validation has run
        ' before the caller asserts.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Ranks the control's direct TextBox children from left to right, with rank 0 the leftmost; in
    ''' VSDateTimeBox the tests type hours into rank 1. ElementAt throws when there are fewer than
    ''' p_Rang + 1 boxes.
    ''' </summary>
    Private Shared Function Boite(ByVal p_Ctl As Control, Optional ByVal p_Rang As Integer = 0) As TextBox
        Return p_Ctl.Controls.OfType(Of TextBox)().OrderBy(Function(t) t.Left).ElementAt(p_Rang)
    End Function

    ' Ctrl tenu : l'état du clavier que Mono lit pour Control.ModifierKeys
    Private Shared Sub Ctrl(ByVal p_Tenu As Boolean)
        ' Mono keeps the keyboard state in its private driver, reached here by reflection; where
        ' the XplatUI type is not found, this line throws.
        Dim l_Driver As Object = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetField("driver", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        ' Both binding flags are given so that the Keyboard field is found whether it is static or
        ' per instance.
        Dim l_Clavier As Object = l_Driver.GetType().GetField("Keyboard", BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(l_Driver)
        ' The table is indexed by virtual key code, and the high bit &H80 marks a key as down.
        ' ControlKey stays reported as held until a call with False writes 0 back.
        CType(Membre(l_Clavier, "key_state_table"), Byte())(Keys.ControlKey) = CByte(If(p_Tenu, &H80, 0))
    End Sub

    ' Ce que l'écran montre du contrôle
    Private Shared Function Ecran(ByVal p_Ctl As Control) As Bitmap
        ' Five rounds of DoEvents with 20 ms pauses, about 100 ms in all, give the display time to
        ' paint before the screen is copied.
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        ' CopyFromScreen reads whatever the screen shows over the client area, so the control must
        ' be visible and not covered by another window.
        Dim l_Zone As Rectangle = p_Ctl.RectangleToScreen(p_Ctl.ClientRectangle)
        Dim l_Bmp As New Bitmap(l_Zone.Width, l_Zone.Height)
        Using l_G As Graphics = Graphics.FromImage(l_Bmp)
            l_G.CopyFromScreen(l_Zone.Location, Point.Empty, l_Zone.Size)
        End Using
        Return l_Bmp
    End Function

    Private Shared Function Encre(ByVal p_Image As Bitmap, ByVal p_Zone As Rectangle) As Integer
        ' Counts the pixels of p_Zone whose red channel is below 100, so a white background counts
        ' nothing while black text counts. A 60 by 20 zone gives 0 to 1200, and a zone reaching
        ' outside the image makes GetPixel throw.
        Return Enumerable.Range(p_Zone.Left, p_Zone.Width).Sum(Function(x) Enumerable.Range(p_Zone.Top, p_Zone.Height).Count(Function(y) p_Image.GetPixel(x, y).R < 100))
    End Function

    ''' <summary>
    ''' DrawToBitmap paints the control off screen, so unlike Ecran the result does not depend on
    ''' what the screen shows.
    ''' </summary>
    Private Shared Function Rendu(ByVal p_Ctl As Control) As Bitmap
        Dim l_Bmp As New Bitmap(p_Ctl.Width, p_Ctl.Height)
        p_Ctl.DrawToBitmap(l_Bmp, New Rectangle(Point.Empty, l_Bmp.Size))
        Return l_Bmp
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

        ' The letter never reaches the inner box: it must read "123" even before validation.
        Taper(l_Box.Controls(0), "12a3")
        Assert.Equal("123", l_Box.Controls(0).Text)
        Quitter()
        ' Validation hands over the converted value as a Long, so 123L is expected, not the
        ' Integer 123.
        Assert.Equal(123L, l_Valeur)
        Assert.Equal("123", l_Box.BoxText)
        ' Once validated, the inner box shows the number, its unit and a trailing space, while
        ' BoxText keeps only the number.
        Assert.Equal("123 kg ", l_Box.Controls(0).Text)

        l_Box.Controls(0).Focus()
        ' Focus goes back into the box first. The click then lands 6 pixels right of the inner
        ' text box, where the right button is expected, and exactly one RightButtonClick must
        ' follow.
        Cliquer(l_Box, l_Box.Controls(0).Right + 6, 10)
        Assert.Equal(1, l_Clic)
    End Sub

    <Fact>
    Public Sub VSTextBox_refuse_hors_bornes_et_cache_le_zero()
        Dim l_Box As VSTextBox = Heberger(New VSTextBox With {.BoxDataType = eTextBoxDataType.Integer, .MinValue = 1, .MaxValue = 200})
        Heberger(New VSUniteTextBox)
        l_Box.BoxText = "50"

        ' Tab vers une boîte composée : un seul message (Mono revalidait pour chaque conteneur traversé)
        Dim l_Messages As New List(Of String)
        Using Fermer_Les_Messages(l_Messages)
            Taper(l_Box.Controls(0), "999")
            ' The arguments are forward, tab stops only, nested controls and wrap, which is the
            ' move a Tab key makes from l_Box toward the composite box hosted above.
            m_Form.SelectNextControl(l_Box, True, True, True, True)
        End Using
        ' Single fails on zero messages or on more than one, and the one message must name the
        ' lower bound of the 1..200 range; the refused 999 leaves "50" in place.
        Assert.Contains("entre 1", l_Messages.Single())
        Assert.False(l_Box.DataEntryValidated)
        Assert.Equal("50", l_Box.BoxText)

        l_Box.BoxText = "0"
        ' By default a zero shows as an empty box; with ZeroYes the same value shows as "0 ".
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
        ' Minutes are stored: "1h30" gives 60 + 30 = 90, shown back as "1:30 ".
        Assert.Equal(90, l_Box.Valeur)
        Assert.Equal("1:30 ", Boite(l_Box).Text)

        ' Liée à une colonne en minutes : 30 s'affiche 0:30, et "1h30" y est enregistré 90
        Dim l_Table As New DataTable()
        l_Table.Columns.Add("Min", GetType(Integer))
        l_Table.Rows.Add(30)
        Dim l_Liee As VSUniteTextBox = Heberger(New VSUniteTextBox With {.BoxLeft = 100})
        l_Liee.BindData(l_Table, "Min")
        Application.DoEvents()
        ' The bound row holds 30 minutes, so the box shows "0:30 ", and leaving after typing
        ' "1h30" writes 90 back into the row.
        Assert.Equal("0:30 ", Boite(l_Liee).Text)
        Taper(Boite(l_Liee), "1h30")
        Quitter()
        Assert.Equal(90, l_Table.Rows(0)("Min"))
    End Sub

    <Fact>
    Public Sub VSDateTimeBox_date_saisie_puis_choisie_au_calendrier()
        Dim l_Box As VSDateTimeBox = Heberger(New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .CalButtonsVisible = True})
        ' The date is typed in the current culture's short date pattern, so the test reads the
        ' same under any culture; the second box takes the time.
        Taper(Boite(l_Box), New Date(2024, 3, 15).ToString("d"))
        Taper(Boite(l_Box, 1), "9h30")
        Quitter()
        Assert.Equal(New Date(2024, 3, 15, 9, 30, 0), l_Box.BoxDate)

        ' The button rectangle is read from the control's private field, so the click hits the
        ' date button wherever the layout puts it.
        Dim l_Bouton As Rectangle = Membre(Of Rectangle)(l_Box, "_DateBtnBounds")
        Boite(l_Box).Focus()
        Avec_Reponses(Sub() Cliquer(l_Box, l_Bouton.X + 2, l_Bouton.Y + 2),
                      Puis(Sub(f) f.Controls.OfType(Of MonthCalendar)().First().SelectionStart = New Date(2024, 4, 2), Repondre(DialogResult.OK)))
        ' The calendar choice replaces only the date part, and the 9:30 typed before is kept.
        Assert.Equal(New Date(2024, 4, 2, 9, 30, 0), l_Box.BoxDate)
    End Sub

    ' Deux plages (8 h à p_Fin1, 14 h à p_Fin2), l'heure saisie, puis le menu des heures ouvert par son bouton
    Private Function Menu_des_heures(ByVal p_Box As VSDateTimeBox, ByVal p_Fin1 As Integer, ByVal p_Fin2 As Integer, ByVal p_Date As Date) As ContextMenuStrip
        ' The two slots run from 8:00 to p_Fin1 o'clock and from 14:00 to p_Fin2 o'clock.
        p_Box.AddPlage(New VSTimeSlot(New TimeSpan(8, 0, 0), New TimeSpan(p_Fin1, 0, 0)))
        p_Box.AddPlage(New VSTimeSlot(New TimeSpan(14, 0, 0), New TimeSpan(p_Fin2, 0, 0)))
        p_Box.BoxDate = p_Date
        Dim l_Bouton As Rectangle = Membre(Of Rectangle)(p_Box, "_TimeBtnBounds")
        ' The time box, rank 1, takes focus before its button is clicked, and the menu is then
        ' read from the private _cms_Heure field.
        Boite(p_Box, 1).Focus()
        Cliquer(p_Box, l_Bouton.X + 2, l_Bouton.Y + 2)
        Return Membre(Of ContextMenuStrip)(p_Box, "_cms_Heure")
    End Function

    <Fact>
    Public Sub VSDateTimeBox_menu_des_heures_suit_les_plages()
        Dim l_Box As VSDateTimeBox = Heberger(New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .Creneau = 60})
        Dim l_Menu As ContextMenuStrip = Menu_des_heures(l_Box, 10, 15, New Date(2024, 3, 15, 9, 0, 0))
        ' With 60-minute steps, slots 8 to 10 and 14 to 15 list 08:00 09:00 10:00, a separator,
        ' then 14:00 15:00. Both ends of each slot appear.
        Assert.Equal("08:00 09:00 10:00 - 14:00 15:00", String.Join(" ", l_Menu.Items.Cast(Of ToolStripItem).Select(Function(i) If(TypeOf i Is ToolStripSeparator, "-", i.Text))))
        ' Index 4 is 14:00, because indexes 0 to 2 are the morning hours and 3 is the separator;
        ' the day of BoxDate is kept.
        l_Menu.Items(4).PerformClick()
        Application.DoEvents()
        Assert.Equal(New Date(2024, 3, 15, 14, 0, 0), l_Box.BoxDate)
    End Sub

    <Fact>
    Public Sub VSDurationBox_heures_et_minutes()
        ' 135 minutes are 2 hours 15 minutes, so the hours field, the leftmost NumericUpDown,
        ' shows 2.
        Dim l_Box As VSDurationBox = Heberger(New VSDurationBox With {.LabelText = "Délai", .BoxDuration = 135})
        Dim l_Heures As NumericUpDown = l_Box.Controls.OfType(Of NumericUpDown)().OrderBy(Function(n) n.Left).First()
        Assert.Equal(2D, l_Heures.Value)
        Dim l_Vue As Bitmap = Ecran(l_Heures)
        ' The zone leaves out a 2-pixel edge and the right 20 pixels, where a NumericUpDown draws
        ' its up and down buttons.
        Assert.NotEqual(0, Encre(l_Vue, New Rectangle(2, 2, l_Vue.Width - 20, l_Vue.Height - 4)))
        l_Heures.Focus()
        l_Heures.Value = 3
        Quitter()
        ' 3 hours plus the 15 minutes kept give 195 minutes.
        Assert.Equal(195, l_Box.BoxDuration)

        ' Passer en jours garde la durée : 2880 minutes restent 2 jours
        l_Box.BoxDuration = 2880
        l_Box.BoxUnit = eDurationBoxUnit.Day
        ' A focus round trip makes the box validate again under the day unit.
        l_Heures.Focus()
        Quitter()
        Assert.Equal(2880, l_Box.BoxDuration)
    End Sub

    ' Table des pays de VSPhoneTextBox : la France et un autre pays
    Private Shared Function Table_Pays(ByVal p_Autre() As Object) As DataTable
        ' Country code is the primary key, so the second row needs a code other than FR. The
        ' French mask has nine # places and allows 9 or 10 digits.
        Dim l_Pays As New DataTable()
        For Each l_Col As String In {"cod_pays", "lib_pays", "indicatif", "masque"}
            l_Pays.Columns.Add(l_Col)
        Next
        l_Pays.Columns.Add("nb_digits_min", GetType(Integer))
        l_Pays.Columns.Add("nb_digits_max", GetType(Integer))
        l_Pays.PrimaryKey = {l_Pays.Columns(0)}
        l_Pays.Rows.Add("FR", "France", "33", "(0)# ## ## ## ##", 9, 10)
        l_Pays.Rows.Add(p_Autre)
        Return l_Pays
    End Function

    <Fact>
    Public Sub VSPhoneTextBox_formate_selon_le_pays()
        Dim l_Pays As DataTable = Table_Pays({"CH", "Suisse", "41", "", 9, 9})
        Dim l_Box As VSPhoneTextBox = Heberger(New VSPhoneTextBox With {.CountryTable = l_Pays, .DefaultCountryCode = "FR"})
        Taper(Boite(l_Box), "0123456789")
        Quitter()
        ' The leading 0 is dropped, the nine digits 123456789 fill the nine # places of "(0)# ##
        ' ## ## ##", and +33 comes first.
        Assert.Equal("+33 (0)1 23 45 67 89", l_Box.BoxText)
        l_Box.BoxText = "+41 22 555"
        ' With an empty mask, the Swiss number is shown as given.
        Assert.Equal("+41 22 555", Boite(l_Box).Text)
    End Sub

    <Fact>
    Public Sub VSEmailTextBox_refuse_une_adresse_mal_formee()
        Dim l_Box As VSEmailTextBox = Heberger(New VSEmailTextBox)
        Taper(Boite(l_Box), "luc@cd.fr")
        Quitter()
        Assert.Equal("luc@cd.fr", l_Box.BoxText)
        ' "@@" raises exactly one message with this text, which is answered OK.
        Assert.Equal("Adresse email incorrecte.", Avec_Reponses(Sub()
                                                                    Taper(Boite(l_Box), "@@")
                                                                    Quitter()
                                                                End Sub, Repondre(DialogResult.OK)).Single())
        Assert.False(l_Box.DataEntryValidated)
    End Sub

    <Fact>
    Public Sub VSFilterTextBox_construit_le_filtre_de_la_saisie()
        Dim l_Box As VSFilterTextBox = Heberger(New VSFilterTextBox With {.ColumnName = "Ville"})
        ' The trailing * is a wildcard: through DataTable.Select the built filter keeps Paris and
        ' not Lyon.
        Taper(Boite(l_Box), "Par*")
        Quitter()
        Assert.True(l_Box.BuildFilter())
        Dim l_Villes As New DataTable()
        l_Villes.Columns.Add("Ville")
        l_Villes.Rows.Add("Paris") : l_Villes.Rows.Add("Lyon")
        Assert.Equal("Paris", l_Villes.Select(l_Box.Filter).Single()(0))

        l_Box.ColumnName = "Postes"
        l_Box.ColumnType = eFilterTextBoxColumnType.Integer
        ' Text that is not a number makes BuildFilter fail on an integer column, and the box marks
        ' it with " (?)".
        l_Box.BoxText = "abc"
        Assert.False(l_Box.BuildFilter())
        Assert.Equal("abc (?)", l_Box.BoxText)

        ' Deux dates données : les lignes de l'une ou de l'autre ; une date exclue : les autres lignes
        Dim l_Fins As New DataTable()
        l_Fins.Columns.Add("Fin", GetType(Date))
        l_Fins.Rows.Add(#2/1/2020#) : l_Fins.Rows.Add(#2/3/2020#)
        l_Box.ColumnName = "Fin"
        l_Box.ColumnType = eFilterTextBoxColumnType.Date
        ' Two dates joined by ";" keep the rows of either date.
        l_Box.BoxText = #2/1/2020#.ToString("d") & ";" & #2/3/2020#.ToString("d")
        Assert.True(l_Box.BuildFilter())
        Assert.Equal(2, l_Fins.Select(l_Box.Filter).Length)
        ' A "<>" prefix turns the date into an exclusion, leaving only the 3 February row.
        l_Box.BoxText = "<>" & #2/1/2020#.ToString("d")
        Assert.True(l_Box.BuildFilter())
        Assert.Equal(#2/3/2020#, l_Fins.Select(l_Box.Filter).Single()(0))
    End Sub

    ' Le plus simple des sélecteurs qu'un appelant puisse passer : la liste des codes de la table
    Private Class PickerListe
        Inherits Form
        Implements IfrmPickerCodeLib
        Public ReadOnly Liste As New ListBox
        ''' <summary>
        ''' The view is created in Formulaire_Configurer, filtered in Codes_Filtrer_Liste, and read
        ''' at Liste.SelectedIndex by Code_Choisi and Libelle_Choisi, so list items and view rows
        ''' must stay in the same order.
        ''' </summary>
        Private m_Vue As DataView
        Public Property FiltreGrille As String Implements IfrmPickerCodeLib.FiltreGrille
        Public Property ds_ListeCodes As DataSet Implements IfrmPickerCodeLib.ds_ListeCodes
        Public Property Nom_DataTable As String Implements IfrmPickerCodeLib.Nom_DataTable
        Public Property Nom_Colonne_Code As String Implements IfrmPickerCodeLib.Nom_Colonne_Code
        Public Property Nom_Colonne_Libelle As String Implements IfrmPickerCodeLib.Nom_Colonne_Libelle
        Public Property Code_Initial As String Implements IfrmPickerCodeLib.Code_Initial
        Public Property Options_Visible As Boolean Implements IfrmPickerCodeLib.Options_Visible
        Public Property Titre As String Implements IfrmPickerCodeLib.Titre
        ''' <summary>
        ''' Location is implemented by a private property of another name because Form already has
        ''' Location. A point set through the interface is only stored and does not move the form.
        ''' </summary>
        Private Property Position As Point Implements IfrmPickerCodeLib.Location
        ''' <summary>
        ''' With nothing selected, SelectedIndex is -1 and the view indexer throws.
        ''' </summary>
        Public ReadOnly Property Code_Choisi As String() Implements IfrmPickerCodeLib.Code_Choisi
            Get
                Return {CStr(m_Vue(Liste.SelectedIndex)(Nom_Colonne_Code))}
            End Get
        End Property
        Public ReadOnly Property Libelle_Choisi As String() Implements IfrmPickerCodeLib.Libelle_Choisi
            Get
                Return {CStr(m_Vue(Liste.SelectedIndex)(Nom_Colonne_Libelle))}
            End Get
        End Property
        Public Sub New()
            Controls.Add(Liste)
        End Sub
        ''' <summary>
        ''' Options and extra filters are accepted and ignored, so only FiltreGrille limits the
        ''' list.
        ''' </summary>
        Public Sub Ajoute_Option(Code As Integer, Label As String, Etat As Boolean, Filtre As String, RelationFiltreLier As String, ColonneLier As String, FiltreLier As String) Implements IfrmPickerCodeLib.Ajoute_Option
        End Sub
        Public Sub Ajoute_Filtre_Code_Libelle(iCode As Integer, Libelle As String, NomChampCodeFiltrage As String, NomChampLibFiltrage As String, LibChampCodeFiltrage As String, LibChampLibelleFiltrage As String, ValeurCodeDefaut As String, ValeurLibelleDefaut As String, FiltreOptionnel As String) Implements IfrmPickerCodeLib.Ajoute_Filtre_Code_Libelle
        End Sub
        ''' <summary>
        ''' This must run before Codes_Filtrer_Liste, which uses the view made here.
        ''' </summary>
        Public Sub Formulaire_Configurer() Implements IfrmPickerCodeLib.Formulaire_Configurer
            m_Vue = New DataView(ds_ListeCodes.Tables(Nom_DataTable))
        End Sub
        Public Sub Codes_Filtrer_Liste() Implements IfrmPickerCodeLib.Codes_Filtrer_Liste
            m_Vue.RowFilter = FiltreGrille
            ' Items are appended in view order, which is the order the Choisi properties rely on.
            Liste.Items.AddRange(m_Vue.Cast(Of DataRowView).Select(Function(r) r(Nom_Colonne_Libelle)).ToArray())
        End Sub
        ''' <summary>
        ''' Form.ShowDialog already has the interface member's name, so the implementation is named
        ''' Afficher and shows the form modally over owner.
        ''' </summary>
        Public Function Afficher(owner As IWin32Window) As DialogResult Implements IfrmPickerCodeLib.ShowDialog
            Return ShowDialog(owner)
        End Function
    End Class

    <Fact>
    Public Sub VsCodeLibellePicker_code_saisi_ou_choisi_dans_le_selecteur_et_code_absent_refuse()
        ' Un nombre tapé dans une boîte entière est gardé
        Dim l_Nombre As VsCodeLibellePicker = Heberger(New VsCodeLibellePicker With {.BoxDataType = eTextBoxDataType.Integer, .MinValue = 0, .MaxValue = 1000})
        Taper(Boite(l_Nombre), "12")
        Quitter()
        Assert.Equal("12", l_Nombre.BoxText)

        Dim l_Source As New DataSet
        ' The third country is inactive, so "Actif = True" keeps only France and Belgique.
        With l_Source.Tables.Add("Pays")
            .Columns.Add("Code") : .Columns.Add("Libelle") : .Columns.Add("Actif", GetType(Boolean))
            .Rows.Add("FR", "France", True) : .Rows.Add("BE", "Belgique", True) : .Rows.Add("XX", "Ancien", False)
        End With
        Dim l_Box As VsCodeLibellePicker = Heberger(New VsCodeLibellePicker With {.Source = l_Source, .Table = "Pays", .Colonne_Code = "Code",
                                                                                 .Colonne_Libelle = "Libelle", .Filtre_Permanent = "Actif = True",
                                                                                 .Picker = New PickerListe, .RbtnVisible = True, .BoxLeft = 100})
        Dim l_Changements As Integer
        AddHandler l_Box.Changement_Code, Sub(ByRef s As Object, ByRef e As EventArgs) l_Changements += 1

        Taper(Boite(l_Box), "be")
        Quitter()
        Assert.Equal("Belgique", l_Box.GetLibelle())
        ' Lowercase "be" finds BE and its label, and exactly one code change is raised.
        Assert.Equal(1, l_Changements)

        Boite(l_Box).Focus()
        Dim l_Bouton As Rectangle = Membre(Of Rectangle)(l_Box, "_RbtnBounds")
        Dim l_Choix As String = Nothing
        ' The form shown is the PickerListe given as Picker. The test records its labels, selects
        ' the first row and closes it with OK.
        Avec_Reponses(Sub() Cliquer(l_Box, l_Bouton.X + 2, l_Bouton.Y + 2),
                      Sub(f)
                          Dim l_Liste As ListBox = CType(f, PickerListe).Liste
                          l_Choix = String.Join(",", l_Liste.Items.Cast(Of String))
                          l_Liste.SelectedIndex = 0
                          f.DialogResult = DialogResult.OK
                      End Sub)
        ' XX is filtered out, and the first row is France, so the code becomes FR.
        Assert.Equal("France,Belgique", l_Choix)
        Assert.Equal("FR", l_Box.GetCode())
        Assert.Equal("France", l_Box.GetLibelle())

        Boite(l_Box).Text = ""
        Taper(Boite(l_Box), "ZZ")
        Quitter()
        ' A code that is not in the table is refused: the box is not validated, turns salmon and
        ' shows an empty label.
        Assert.False(l_Box.DataEntryValidated)
        Assert.Equal(Color.Salmon, l_Box.BoxBackColor)
        Assert.Equal("", l_Box.GetLibelle())
    End Sub

    <Fact>
    Public Sub VSComboBox_et_VSListBox_rendent_la_cle_de_l_element_choisi()
        Dim l_Combo As VSComboBox = Heberger(New VSComboBox With {.LabelText = "Couleur", .BoxLeft = 100})
        Dim l_Liste As VSListBox = Heberger(New VSListBox, 60)
        ' Both controls are held as Object, so AddKey is called late bound on each, adding labels
        ' with keys R, V and B.
        For Each l_Ctl As Object In {l_Combo, l_Liste}
            l_Ctl.AddKey("Rouge", "R") : l_Ctl.AddKey("Vert", "V") : l_Ctl.AddKey("Bleu", "B")
        Next
        Dim l_Choix As New List(Of String)
        AddHandler l_Combo.SelectedIndexChanged, Sub(s, e) l_Choix.Add(l_Combo.SelectedKey)
        ' Setting the key already raises SelectedIndexChanged, which records "V".
        l_Combo.SelectedKey = "V"
        Dim l_Interne As ComboBox = l_Combo.Controls.OfType(Of ComboBox)().Single()
        l_Interne.Focus()
        ' WM_KEYDOWN (&H100) with Down moves the inner combo to Bleu, and the second event records
        ' "B".
        Envoyer(l_Interne, &H100, Keys.Down, 0)
        Assert.Equal({"V", "B"}, l_Choix)

        l_Liste.SelectedKey = "B"
        Assert.Equal("Bleu", l_Liste.SelectedItem)
        Cliquer(l_Liste, 5, 3)
        ' A click 3 pixels from the top lands on the first item, Rouge.
        Assert.Equal("R", l_Liste.SelectedKey)
    End Sub

    <Fact>
    Public Sub VSImageComboBox_dessine_l_image_de_chaque_element()
        Dim l_Images As New ImageList
        For Each l_Couleur As Color In {Color.Red, Color.Blue}
            Dim l_Bmp As New Bitmap(16, 16)
            Graphics.FromImage(l_Bmp).Clear(l_Couleur)
            l_Images.Images.Add(l_Bmp)
        Next
        Dim l_Combo As VSImageComboBox = Heberger(New VSImageComboBox With {.ImageList = l_Images, .ImageItemVisible = True})
        l_Combo.Items.AddRange({"Rouge", "Bleu"})
        l_Combo.SelectedIndex = 1
        Application.DoEvents()
        ' The second item is selected and the second image is blue, so the painted pixel 8 pixels
        ' in at mid height must be blue.
        Assert.Equal(Color.Blue.ToArgb(), Rendu(l_Combo).GetPixel(8, l_Combo.Height \ 2).ToArgb())
    End Sub

    <Fact>
    Public Sub VSCheckBox_coche_au_clic()
        Dim l_Case As VSCheckBox = Heberger(New VSCheckBox With {.LabelText = "Actif"})
        Dim l_Changements As Integer
        AddHandler l_Case.CheckedChanged, Sub(s, e) l_Changements += 1
        Dim l_Interne As CheckBox = l_Case.Controls.OfType(Of CheckBox)().Single()
        ' The click goes to the inner CheckBox, and the wrapper must report checked and raise
        ' CheckedChanged once.
        Cliquer(l_Interne, 5, 5)
        Assert.True(l_Case.Checked)
        Assert.Equal(1, l_Changements)
    End Sub

#End Region

#Region " Listes et arbres "

    <Fact>
    Public Sub VSListView_clic_sur_un_element_choisi_le_garde_seul()
        Dim l_Liste As VSListView = Heberger(New VSListView With {.View = View.Details, .FullRowSelect = True}, 100)
        l_Liste.Columns.Add("Fichier", 200)
        l_Liste.Items.AddRange({New ListViewItem("a.lic"), New ListViewItem("b.lic"), New ListViewItem("c.lic")})
        l_Liste.Items(0).Selected = True
        ' Two items are selected before the click, so a click on one of them must leave it as the
        ' only selection.
        l_Liste.Items(1).Selected = True
        Dim l_Point As Rectangle = l_Liste.Items(1).Bounds
        Cliquer(l_Liste, l_Point.X + 5, l_Point.Y + 3)
        Assert.Equal({"b.lic"}, l_Liste.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub VSTreeView_multi_selection_au_ctrl_clic()
        Dim l_Arbre As VSTreeView = Heberger(New VSTreeView With {.EnableMultiSelection = True}, 100)
        Dim l_Racine As TreeNode = l_Arbre.Nodes.Add("Serveur")
        Dim l_A As TreeNode = l_Racine.Nodes.Add("Licences"), l_B As TreeNode = l_Racine.Nodes.Add("Journaux")
        ' Child node Bounds are empty until the parent is expanded and drawn, hence Expand and
        ' DoEvents before reading them.
        l_Racine.Expand()
        Application.DoEvents()
        Cliquer(l_Arbre, l_A.Bounds.X + 2, l_A.Bounds.Y + 2)
        ' Ctrl is held only around the second click and released in Finally, since the key table
        ' is static and would leave Ctrl held for later tests.
        Ctrl(True)
        Try
            Cliquer(l_Arbre, l_B.Bounds.X + 2, l_B.Bounds.Y + 2)
        Finally
            Ctrl(False)
        End Try
        Assert.Equal({l_A, l_B}, l_Arbre.SelectedNodesList)
        Assert.Equal(SystemColors.Highlight, l_A.BackColor)
        ' A plain click reduces the selection to the clicked node and clears the other node's
        ' highlight.
        Cliquer(l_Arbre, l_A.Bounds.X + 2, l_A.Bounds.Y + 2)
        Assert.Equal({l_A}, l_Arbre.SelectedNodesList)
        Assert.NotEqual(SystemColors.Highlight, l_B.BackColor)
    End Sub

    <Fact>
    Public Sub VSTriStateTreeview_case_a_trois_etats_au_clic_sur_l_icone()
        Dim l_Arbre As VSTriStateTreeview = Heberger(New VSTriStateTreeview, 100)
        Dim l_Droits As TreeNode = l_Arbre.Nodes.Add("Droits")
        Dim l_Lire As TreeNode = l_Droits.Nodes.Add("Lire"), l_Ecrire As TreeNode = l_Droits.Nodes.Add("Écrire")
        l_Droits.Expand()
        Application.DoEvents()
        ' The check image sits left of the node text, so the point is 10 pixels left of the node's
        ' Bounds and 5 pixels down.
        Dim l_Icone As New Point(l_Lire.Bounds.X - 10, l_Lire.Bounds.Y + 5)
        ' The real pointer is placed on the same point, so Cursor.Position and the click
        ' coordinates agree.
        Cursor.Position = l_Arbre.PointToScreen(l_Icone)
        Cliquer(l_Arbre, l_Icone.X, l_Icone.Y)
        Assert.True(l_Arbre.IsNodeChecked(l_Lire))
        ' With one of two children checked, the parent is grey-checked.
        Assert.Equal(VSTriStateTreeview.eCheckState.GreyChecked, l_Arbre.GetNodeCheckState(l_Droits))

        ' Checking the parent checks both children, and 2 checked nodes are expected.
        l_Arbre.CheckNode(l_Droits)
        Assert.Equal(2, l_Arbre.GetNodeCheckedCount())
        ' With one child unchecked the parent stays grey, and with none checked it becomes
        ' unchecked.
        l_Arbre.UncheckNode(l_Ecrire)
        Assert.Equal(VSTriStateTreeview.eCheckState.GreyChecked, l_Arbre.GetNodeCheckState(l_Droits))
        l_Arbre.UncheckNode(l_Lire)
        Assert.Equal(VSTriStateTreeview.eCheckState.Unchecked, l_Arbre.GetNodeCheckState(l_Droits))
    End Sub

#End Region

#Region " Texte et mise en page "

    <Fact>
    Public Sub VSRichTextBox_imprime_sur_plusieurs_pages_et_insere_au_curseur()
        Dim l_Texte As VSRichTextBox = Heberger(New VSRichTextBox, 100)
        l_Texte.Text = String.Join(vbLf, Enumerable.Range(1, 120).Select(Function(i) "Ligne " & i))
        Dim l_Pages As New List(Of Bitmap), l_Suite As Boolean
        ' Print is called once per page with new arguments while HasMorePages stays set. The cap
        ' of 10 pages stops the loop if it never clears.
        Do
            Dim l_Page As New Bitmap(850, 1100)
            Using l_G As Graphics = Graphics.FromImage(l_Page)
                l_G.Clear(Color.White)
                ' The margin bounds are a 650 by 900 area at 100,100 on an 850 by 1100 page, with
                ' no page settings.
                Dim l_Args As New Printing.PrintPageEventArgs(l_G, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), Nothing)
                l_Texte.Print(l_Args)
                l_Suite = l_Args.HasMorePages
            End Using
            l_Pages.Add(l_Page)
        Loop While l_Suite AndAlso l_Pages.Count < 10
        ' The 120 lines must take exactly two pages, and each page must show ink where its first
        ' line starts at the top left of the margins.
        Assert.Equal(2, l_Pages.Count)
        Assert.All(l_Pages, Sub(p) Assert.NotEqual(0, Encre(p, New Rectangle(100, 100, 60, 20))))

        l_Texte.Text = "ab"
        l_Texte.SelectionStart = 1
        l_Texte.Inserer_Texte("X")
        ' Inserting "X" at position 1 of "ab" gives "aX b", so the inserted text is followed by a
        ' space.
        Assert.Equal("aX b", l_Texte.Text)
    End Sub

    <Fact>
    Public Sub VSNotePad_gras_et_couleur_sur_la_selection()
        Dim l_Note As VSNotePad = Heberger(New VSNotePad With {.LabelText = "Mémo", .BoxLeft = 60, .BoxWidth = 300}, 100)
        l_Note.BoxText = "un mot"
        ' The inner editor and toolbar are found by name, searching all nested controls.
        Dim l_Texte As VSRichTextBox = l_Note.Controls.Find("VsRichTextBox1", True).OfType(Of VSRichTextBox).Single()
        Dim l_Barre As ToolStrip = l_Note.Controls.Find("ts_NotePad", True).OfType(Of ToolStrip).Single()
        l_Texte.Focus()
        Application.DoEvents()
        Assert.True(l_Barre.Visible)
        ' Characters 3 to 5 are "mot", and bold and red apply to that selection only.
        l_Texte.Select(3, 3)
        l_Barre.Items("btn_Bold").PerformClick()
        Dim l_Couleurs As VSToolStripColorPickerButton = CType(l_Barre.Items("btn_ForeColor"), VSToolStripColorPickerButton)
        l_Couleurs.DropDownItems.OfType(Of VSToolStripColorPickerItem).First(Function(i) i.ItemColor = Color.Red).PerformClick()
        ' Character 4, inside "mot", must be bold and red, while character 0, in "un", stays
        ' regular.
        l_Texte.Select(4, 1)
        Assert.True(l_Texte.SelectionFont.Bold)
        Assert.Equal(Color.Red.ToArgb(), l_Texte.SelectionColor.ToArgb())
        l_Texte.Select(0, 1)
        Assert.False(l_Texte.SelectionFont.Bold)
    End Sub

    <Fact>
    Public Sub VSCustomTabControl_onglets_masques_puis_remis_a_leur_place()
        Dim l_Onglets As VSCustomTabControl = Heberger(New VSCustomTabControl With {.ColorTabManager = VSCustomTabControl.eTabColorManager.Gradient}, 150)
        Dim l_Pages() As VSCustomTabPage = {New VSCustomTabPage With {.Text = "Un"}, New VSCustomTabPage With {.Text = "Deux"}, New VSCustomTabPage With {.Text = "Trois"}}
        l_Onglets.TabPages.AddRange(l_Pages)
        l_Pages(1).TabState = VSCustomTabPage.eTabState.Alert
        Application.DoEvents()
        Dim l_Onglet As Rectangle = l_Onglets.GetTabRect(1)
        ' The Alert state must paint the second tab red: the pixel near the middle of its bottom
        ' edge needs a red channel above 200.
        Assert.True(Rendu(l_Onglets).GetPixel(l_Onglet.X + l_Onglet.Width \ 2, l_Onglet.Bottom - 2).R > 200)

        ' Hiding a page takes it out of TabPages, yet Find_Tab_By_Text still finds it.
        l_Pages(1).Visible = False
        Assert.Equal({"Un", "Trois"}, l_Onglets.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
        Assert.Same(l_Pages(1), l_Onglets.Find_Tab_By_Text("Deux"))
        l_Pages(2).Tag = l_Onglets
        Assert.Same(l_Pages(2), l_Onglets.Find_Tab_By_Tag(l_Onglets))
        ' Shown again, the page returns to its place between Un and Trois; a larger font must then
        ' make the tabs taller.
        l_Pages(1).Visible = True
        Assert.Equal({"Un", "Deux", "Trois"}, l_Onglets.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
        l_Onglets.Font = New Font(l_Onglets.Font.FontFamily, 16)
        Application.DoEvents()
        Assert.True(l_Onglets.GetTabRect(1).Height > l_Onglet.Height)
    End Sub

    <Fact>
    Public Sub VSLine_trace_la_ligne_apres_son_titre()
        Dim l_Ligne As VSLine = Heberger(New VSLine With {.Text = "Listes"}, 20)
        Dim l_Image As Bitmap = Rendu(l_Ligne)
        ' Ten pixels from the right end, at mid height, the line after the title must be dark
        ' gray.
        Assert.Equal(Color.DarkGray.ToArgb(), l_Image.GetPixel(l_Ligne.Width - 10, l_Ligne.Height \ 2).ToArgb())
    End Sub

    <Fact>
    Public Sub VSToolStripAreaMenuItem_retient_la_zone_cliquee()
        Dim l_Menu As New MenuStrip
        Dim l_Vue As New ToolStripMenuItem("Vue")
        ' This fixed-size item with two areas and CheckOnClick lives in a MenuStrip drop-down
        ' rather than being hosted by Heberger.
        Dim l_Item As New VSToolStripAreaMenuItem With {.Text = "Affichage", .AutoSize = False, .Size = New Size(260, 24), .CheckOnClick = True}
        l_Item.Area(0).Text = "Liste"
        l_Item.Area(1).Text = "Détail"
        l_Vue.DropDownItems.Add(l_Item)
        l_Menu.Items.Add(l_Vue)
        m_Form.Controls.Add(l_Menu)
        m_Form.Show()
        l_Vue.ShowDropDown()
        Application.DoEvents()
        Dim l_Zone As Rectangle = l_Item.Area(0).Bounds
        ' Area bounds are relative to the item, so the item's Bounds are added to click in
        ' drop-down coordinates.
        Cliquer(l_Vue.DropDown, l_Item.Bounds.X + l_Zone.X + 3, l_Item.Bounds.Y + l_Zone.Y + 3)
        Assert.Equal(0, l_Item.AreaIndex)
        Assert.True(l_Item.Checked)
        ' The drop-down is opened again before the second area is clicked.
        l_Vue.ShowDropDown()
        Application.DoEvents()
        l_Zone = l_Item.Area(1).Bounds
        Cliquer(l_Vue.DropDown, l_Item.Bounds.X + l_Zone.X + 3, l_Item.Bounds.Y + l_Zone.Y + 3)
        Assert.Equal(1, l_Item.AreaIndex)
    End Sub

    <Fact>
    Public Sub VSDiagram1_clic_sur_une_boite_et_sur_un_lien()
        Dim l_Diagramme As VSDiagram1 = Heberger(New VSDiagram1 With {.BoxLines = 2, .CentralBoxLines = 2}, 330)
        l_Diagramme.AddCentralBox(1)(0) = "Licence"
        l_Diagramme.AddTopBox(2)(0) = "Serveur"
        l_Diagramme.AddBottomBox(3)(0) = "Poste"
        l_Diagramme.AddTopLink(10, 2, 0).LabelText = "héberge"
        Dim l_Lien As VSDiagramLink = l_Diagramme.AddBottomLink(11, 3, 0)
        l_Diagramme.Refresh()
        Application.DoEvents()
        Dim l_Boites As New List(Of String), l_Liens As New List(Of Integer)
        AddHandler l_Diagramme.BoxClick, Sub(s, e) l_Boites.Add(e.Box(0))
        AddHandler l_Diagramme.LinkClick, Sub(s, e) l_Liens.Add(e.Link.Id_Link)

        ' The link's second box is Poste, and the click lands 5 pixels inside its rectangle.
        Dim l_Poste As Rectangle = l_Diagramme.GetBox(l_Lien.Key_Box2).Rect
        Cliquer(l_Diagramme, l_Poste.X + 5, l_Poste.Y + 5)
        ' The click is at the first anchor's X, halfway down to the first break point, which is
        ' expected to select link 11 and raise only its LinkClick.
        Cliquer(l_Diagramme, l_Lien.Anchor1.X, (l_Lien.Anchor1.Y + l_Lien.Break1.Y) \ 2)
        Assert.Equal({"Poste"}, l_Boites)
        Assert.Equal({11}, l_Liens)
        Assert.True(l_Diagramme.GetLinkSelected() Is l_Lien)

        ' Deux niveaux demandés une fois les boîtes posées : le diagramme se dessine toujours
        l_Diagramme.NbLevels = 2
        ' Only painting without an exception is checked after the level change.
        Rendu(l_Diagramme)
    End Sub

    <Fact>
    Public Sub VSCtlManager_valide_et_imprime_les_boites_du_formulaire()
        Dim l_Nom As VSTextBox = Heberger(New VSTextBox With {.LabelText = "Nom", .BoxWidth = 200, .BoxText = "Durand"})
        Dim l_Age As VSTextBox = Heberger(New VSTextBox With {.LabelText = "Âge", .BoxWidth = 200, .BoxDataType = eTextBoxDataType.Integer, .MinValue = 1, .MaxValue = 120, .BoxText = "40"})
        Dim l_Manager As New VSCtlManager
        ' Both boxes start valid (Durand, and 40 within 1..120), so the manager's check succeeds.
        Assert.True(l_Manager.Valider_Saisie_VSTextBox(m_Form.Controls))
        Avec_Reponses(Sub()
                          ' 999 is above 120, so the refusal message is answered OK and the
                          ' manager then reports the form invalid.
                          Taper(l_Age.Controls(0), "999")
                          Quitter()
                      End Sub, Repondre(DialogResult.OK))
        Assert.False(l_Manager.Valider_Saisie_VSTextBox(m_Form.Controls))

        Dim l_Page As New Bitmap(600, 200)
        Using l_G As Graphics = Graphics.FromImage(l_Page)
            l_G.Clear(Color.White)
            ' Printing from Point.Empty draws each box at its own form position, which is why the
            ' ink zones use l_Nom.Left and Top.
            l_Manager.Imprimer_Controles_DataBox(New Printing.PrintPageEventArgs(l_G, New Rectangle(0, 0, 600, 200), New Rectangle(0, 0, 600, 200), Nothing), m_Form.Controls, Point.Empty)
        End Using
        Assert.NotEqual(0, Encre(l_Page, New Rectangle(l_Nom.Left, l_Nom.Top, 200, l_Nom.Height)))
        ' The second zone starts 220 pixels into the control, beyond the first 200-pixel zone.
        Assert.NotEqual(0, Encre(l_Page, New Rectangle(l_Nom.Left + 220, l_Nom.Top, 200, l_Nom.Height)))
    End Sub

#End Region

#Region " Sous Mono "

    ' Tab comme le clavier le remet : la boîte le passe à son formulaire, qui déplace le focus
    Private Shared Sub Tab(ByVal p_Ctl As Control)
        ' WM_KEYDOWN with Keys.Tab goes through PreProcessMessage, where dialog keys such as Tab
        ' are handled, and DoEvents then runs the focus move and validation.
        Dim l_Msg As Message = Message.Create(p_Ctl.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero)
        p_Ctl.PreProcessMessage(l_Msg)
        Application.DoEvents()
    End Sub

    ' Refus puis correction : un seul message, même quand le gestionnaire de fenêtres réactive la fenêtre à sa
    ' fermeture ; le Tab suivant prend la valeur et passe à la boîte suivante sans erreur
    Private Sub Refus_puis_correction(ByVal p_Saisie As TextBox, ByVal p_Refus As String, ByVal p_Correction As String, ByVal p_Suivante As Control)
        Dim l_Messages As New List(Of String), l_Erreurs As New List(Of Exception)
        ' Exceptions left unhandled in the message loop reach Application.ThreadException while a
        ' handler is attached, so they are collected instead of ending the test. The handler is
        ' removed in Finally because the event is static.
        Dim l_Gestion As Threading.ThreadExceptionEventHandler = Sub(s, e) l_Erreurs.Add(e.Exception)
        AddHandler Application.ThreadException, l_Gestion
        Try
            Using Fermer_Les_Messages(l_Messages)
                Taper(p_Saisie, p_Refus)
                Tab(p_Saisie)
                ' wParam 1 (WA_ACTIVE) tells the form it was activated again, as when the refusal
                ' message closes.
                Envoyer(m_Form, &H6, 1, 0)   ' WM_ACTIVATE
                ' The refused text is selected so the correction replaces it.
                p_Saisie.SelectAll()
                Taper(p_Saisie, p_Correction)
                Tab(p_Saisie)
            End Using
        Finally
            RemoveHandler Application.ThreadException, l_Gestion
        End Try
        Assert.Single(l_Messages)
        Assert.Empty(l_Erreurs)
        Assert.True(p_Suivante.ContainsFocus)
    End Sub

    <Fact>
    Public Sub VSTextBox_valeur_corrigee_apres_un_refus_prise_au_Tab()
        Dim l_Box As VSTextBox = Heberger(New VSTextBox With {.BoxDataType = eTextBoxDataType.Integer, .MinValue = 1, .MaxValue = 100})
        ' 250 is outside 1..100 and refused, and 50 is taken on the next Tab.
        Refus_puis_correction(Boite(l_Box), "250", "50", Heberger(New VSUniteTextBox))
        Assert.Equal("50", l_Box.BoxText)
    End Sub

    <Fact>
    Public Sub VSUniteTextBox_valeur_corrigee_apres_un_refus_prise_au_Tab()
        Dim l_Box As VSUniteTextBox = Heberger(New VSUniteTextBox)
        ' "9h9h9" is refused, and "2h15" gives 2 × 60 + 15 = 135 minutes.
        Refus_puis_correction(Boite(l_Box), "9h9h9", "2h15", Heberger(New VSDateTimeBox))
        Assert.Equal(135, l_Box.Valeur)
    End Sub

    <Fact>
    Public Sub VSDateTimeBox_menu_des_heures_montre_chaque_creneau_apres_la_molette()
        Dim l_Box As VSDateTimeBox = Heberger(New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime})
        Dim l_Menu As ContextMenuStrip = Menu_des_heures(l_Box, 12, 18, New Date(2024, 3, 15, 9, 30, 0))
        Dim l_Dernier As ToolStripItem = l_Menu.Items(l_Menu.Items.Count - 1)
        ' Before any scrolling, the last item, 18:00, must lie inside the menu's client area.
        Assert.True(l_Menu.ClientRectangle.Contains(l_Dernier.Bounds))
        ' WM_MOUSEWHEEL (&H20A) carries the wheel delta in the high word of wParam, so -120
        ' shifted left 16 bits is one notch toward the user.
        Envoyer(l_Menu, &H20A, -120 << 16, 0)
        Cliquer(l_Menu, l_Dernier.Bounds.X + 5, l_Dernier.Bounds.Y + 5)
        Assert.Equal(New Date(2024, 3, 15, 18, 0, 0), l_Box.BoxDate)
    End Sub

    <Fact>
    Public Sub VSPhoneTextBox_pays_choisi_dans_la_liste_apres_effacement()
        Dim l_Pays As DataTable = Table_Pays({"BE", "Belgique", "32", "", 8, 9})
        Dim l_Box As VSPhoneTextBox = Heberger(New VSPhoneTextBox With {.CountryTable = l_Pays, .DefaultCountryCode = "FR", .RbtnVisible = True, .BoxText = "0123456789"})
        Boite(l_Box).Focus()
        Boite(l_Box).SelectAll()
        ' The whole number is selected and erased, so the box is empty when the country list
        ' opens.
        Taper(Boite(l_Box), vbBack)
        Dim l_Bouton As Rectangle = Membre(Of Rectangle)(l_Box, "_RbtnBounds")
        Avec_Reponses(Sub() Cliquer(l_Box, l_Bouton.X + 2, l_Bouton.Y + 2),
                      Puis(Sub(f) f.Controls.OfType(Of ListBox).Single().SelectedItem = "Belgique (32)", Repondre(DialogResult.OK)))
        Envoyer(m_Form, &H6, 1, 0)   ' WM_ACTIVATE, quand la liste se ferme
        ' Choosing Belgium puts its +32 prefix in the empty box.
        Assert.Equal("+32 ", Boite(l_Box).Text)
        Taper(Boite(l_Box), "25123456")
        Quitter()
        ' Eight digits fit Belgium's 8 to 9, and with no mask they follow the prefix as typed.
        Assert.Equal("+32 25123456", Boite(l_Box).Text)
    End Sub

    <Fact>
    Public Sub VSTreeView_multi_selection_lisible_hors_focus()
        Dim l_Arbre As VSTreeView = Heberger(New VSTreeView With {.EnableMultiSelection = True}, 100)
        Dim l_A As TreeNode = l_Arbre.Nodes.Add("Licences"), l_B As TreeNode = l_Arbre.Nodes.Add("Journaux")
        Cliquer(l_Arbre, l_A.Bounds.X + 2, l_A.Bounds.Y + 2)
        Ctrl(True)
        Try
            Cliquer(l_Arbre, l_B.Bounds.X + 2, l_B.Bounds.Y + 2)
        Finally
            Ctrl(False)
        End Try
        ' Focus leaves the tree before the screen is read, so the second selected node must still
        ' show dark pixels within its bounds.
        Quitter()
        Assert.NotEqual(0, Encre(Ecran(l_Arbre), l_B.Bounds))
    End Sub

#End Region

End Class
