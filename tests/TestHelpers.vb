Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' Outils communs aux tests : membres non publics, messages de fenêtre, réponses aux fenêtres modales.
Friend Module TestHelpers

    ' Propriété ou champ, de toute visibilité, de l'objet ou de ses classes de base (contrôles des concepteurs, état interne)
    Public Function Membre(ByVal p_Objet As Object, ByVal p_Nom As String) As Object
        Dim l_Type As Type = p_Objet.GetType()
        Dim l_Portee As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly
        While l_Type IsNot Nothing
            Dim l_Prop As PropertyInfo = l_Type.GetProperty(p_Nom, l_Portee)
            If l_Prop IsNot Nothing Then Return l_Prop.GetValue(p_Objet)
            Dim l_Champ As FieldInfo = l_Type.GetField(p_Nom, l_Portee)
            If l_Champ IsNot Nothing Then Return l_Champ.GetValue(p_Objet)
            l_Type = l_Type.BaseType
        End While
        Throw New MissingMemberException(p_Nom)
    End Function

    Public Function Membre(Of T)(ByVal p_Objet As Object, ByVal p_Nom As String) As T
        Return CType(Membre(p_Objet, p_Nom), T)
    End Function

    ' Message de fenêtre remis au contrôle comme le clavier ou la souris le remettent
    Public Sub Envoyer(ByVal p_Ctl As Control, ByVal p_Msg As Integer, ByVal p_WParam As Integer, ByVal p_LParam As Integer)
        Dim l_WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        l_WndProc.Invoke(p_Ctl, {Message.Create(p_Ctl.Handle, p_Msg, New IntPtr(p_WParam), New IntPtr(p_LParam))})
        Application.DoEvents()
    End Sub

    ' Frappe au clavier dans le contrôle : touche puis caractère
    Public Sub Taper(ByVal p_Ctl As Control, ByVal p_Texte As String)
        p_Ctl.Focus()
        For Each l_Car As Char In p_Texte
            Envoyer(p_Ctl, &H100, AscW(Char.ToUpper(l_Car)), 0)
            Envoyer(p_Ctl, &H102, AscW(l_Car), 0)
        Next
    End Sub

    ' Bouton gauche (ou droit) pressé puis relâché au point donné
    Public Sub Cliquer(ByVal p_Ctl As Control, ByVal p_X As Integer, ByVal p_Y As Integer, Optional ByVal p_Droit As Boolean = False)
        Dim l_Pos As Integer = (p_Y << 16) Or p_X
        Envoyer(p_Ctl, &H200, 0, l_Pos)
        Envoyer(p_Ctl, If(p_Droit, &H204, &H201), If(p_Droit, 2, 1), l_Pos)
        Envoyer(p_Ctl, If(p_Droit, &H205, &H202), 0, l_Pos)
    End Sub

    ' Lance p_Action ; chaque fenêtre modale qui s'ouvre pendant ce temps reçoit à son tour la réponse suivante, jouée
    ' hors du minuteur (une réponse peut en ouvrir une autre). Rend les textes des boîtes de message de Mono.
    Public Function Avec_Reponses(ByVal p_Action As Action, ByVal ParamArray p_Reponses() As Action(Of Form)) As List(Of String)
        Dim l_Messages As New List(Of String)
        Dim l_File As New Queue(Of Action(Of Form))(p_Reponses)
        Dim l_EnCours As New List(Of Form)(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal))   ' déjà ouvertes : pas à nous
        Dim l_Erreur As Exception = Nothing
        Dim l_Timer As New Timer With {.Interval = 50}
        AddHandler l_Timer.Tick,
            Sub()
                If l_File.Count = 0 Then Return
                Dim l_Modale As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso f.DialogResult = DialogResult.None)
                If l_Modale Is Nothing OrElse l_EnCours.Contains(l_Modale) Then Return
                l_EnCours.Add(l_Modale)
                Dim l_Texte As FieldInfo = l_Modale.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                If l_Texte IsNot Nothing Then l_Messages.Add(CStr(l_Texte.GetValue(l_Modale)))
                Dim l_Reponse As Action(Of Form) = l_File.Dequeue()
                l_Modale.BeginInvoke(Sub()
                                         Try
                                             l_Reponse(l_Modale)
                                         Catch ex As Exception
                                             If l_Erreur Is Nothing Then l_Erreur = ex
                                             l_Modale.Close()
                                         Finally
                                             l_EnCours.Remove(l_Modale)
                                         End Try
                                     End Sub)
            End Sub
        l_Timer.Start()
        Try
            p_Action()
        Finally
            l_Timer.Dispose()
        End Try
        If l_Erreur IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(l_Erreur).Throw()
        Assert.Empty(l_File)
        Return l_Messages
    End Function

    ' Ferme chaque boîte de message dès qu'elle s'ouvre, tant que le minuteur rendu vit, et note son texte
    Public Function Fermer_Les_Messages(ByVal p_Messages As List(Of String)) As Timer
        Dim l_Fermeur As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler l_Fermeur.Tick, Sub()
                                       For Each l_Msg As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.DialogResult = DialogResult.None).ToList()
                                           p_Messages.Add(CStr(Membre(l_Msg, "msgbox_text")))
                                           l_Msg.DialogResult = DialogResult.OK
                                       Next
                                   End Sub
        Return l_Fermeur
    End Function

    Public Function Repondre(ByVal p_Resultat As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = p_Resultat
    End Function

    Public Function Puis(ByVal ParamArray p_Actions() As Action(Of Form)) As Action(Of Form)
        Return Sub(f)
                   For Each l_Action As Action(Of Form) In p_Actions
                       l_Action(f)
                   Next
               End Sub
    End Function

End Module
