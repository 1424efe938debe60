' Turns a product's packed option string into readable, localized lines of text. A base class
' holds the licence bag, whose Local.GetText supplies each translated label, and returns empty
' text. Two subclasses override Get_Text_Options: for version 1 or higher they parse the string
' with claChaineOptions and append one label and value line per option through
' StringTools.ConcatNewLine. Versions below 1 give empty text.
Imports CalreVo.Kernel

Public Class claOptionsProduits
    ''' <summary>
    ''' Set by the constructor; subclasses read every label through it.
    ''' </summary>
    Protected _bag As LicenceBag

    Public Sub New(p_oBag As LicenceBag)
        _bag = p_oBag
    End Sub

    ''' <summary>
    ''' Returns empty text for every version and option string unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function Get_Text_Options(p_Version As Integer, p_OPT As String) As String
        Get_Text_Options = ""
    End Function
    ''' <summary>
    ''' Maps True to the localized "oui" and False to "non"; this is the value printed after each
    ''' label.
    ''' </summary>
    Public Function f_Boolean_ToString(p_bool As Boolean) As String
        Select Case p_bool
            Case False
                Return (_bag.Local.GetText(0, "non", "non"))
            Case Else
                Return (_bag.Local.GetText(0, "oui", "oui"))
        End Select
    End Function

End Class
Public Class claOptionsReflexclient
    Inherits claOptionsProduits
    Public Sub New(p_oBag As LicenceBag)
        MyBase.New(p_oBag)
    End Sub
    Public Overrides Function Get_Text_Options(p_Version As Integer, p_OPT As String) As String
        Select Case p_Version
            ' Any version from 1 up, for example 3, uses the version 1 layout, while 0 or a
            ' negative version gives empty text.
            Case Is >= 1
                Get_Text_Options = V_0001(p_OPT)
            Case Else
                Get_Text_Options = ""
        End Select
    End Function
    Private Function V_0001(p_OPT As String)
        Dim Text As String
        Dim Line As String = ""
        Dim l_options As claChaineOptions
        Dim All_Units As Boolean

        Text = ""
        l_options = New claChaineOptions(p_OPT)
        ' The first argument stays 1 while the second runs 1, 2, 3, so three positions are read
        ' and each becomes one line.
        All_Units = l_options.GetOptionBool(1, 1)
        Line = _bag.Local.GetText(0, "Utilisation des noms de noeud pour la réimputation des salariés sur TOPAN :", "Utilisation des noms de noeud pour la réimputation des salariés sur TOPAN :") & " " & f_Boolean_ToString(All_Units)
        StringTools.ConcatNewLine(Text, Line)

        All_Units = l_options.GetOptionBool(1, 2)
        Line = _bag.Local.GetText(0, "Individualisation des unités analytiques dans le PNP :", "Individualisation des unités analytiques dans le PNP :") & " " & f_Boolean_ToString(All_Units)
        StringTools.ConcatNewLine(Text, Line)

        All_Units = l_options.GetOptionBool(1, 3)
        Line = _bag.Local.GetText(0, "Traitement de toutes les unités (francs ou euro) :", "Traitement de toutes les unités (francs ou euro) :") & " " & f_Boolean_ToString(All_Units)
        StringTools.ConcatNewLine(Text, Line)

        Return Text

    End Function
End Class
Public Class claOptionsDirectPlanning
    Inherits claOptionsProduits
    Private dico_base As Dictionary(Of Short, String)

    Public Sub New(p_oBag As LicenceBag)
        MyBase.New(p_oBag)
        ' Keys 0 to 3 map profile codes to localized profile names; the dictionary is built once
        ' per instance.
        dico_base = New Dictionary(Of Short, String)
        dico_base.Add(0, _bag.Local.GetText(0, "Planning Synthétique", "Planning Synthetic"))
        dico_base.Add(1, _bag.Local.GetText(0, "Planning Personnalisé", "Planning Customized"))
        dico_base.Add(2, _bag.Local.GetText(0, "Planning Typé", "Planning Type"))
        dico_base.Add(3, _bag.Local.GetText(0, "Planning Patrimonial", "Planning Patrimonial"))
    End Sub
    Public Overrides Function Get_Text_Options(p_Version As Integer, p_OPT As String) As String
        Select Case p_Version
            Case Is >= 1
                Get_Text_Options = V_0001(p_OPT)
            Case Else
                Get_Text_Options = ""
        End Select
    End Function
    Private Function V_0001(p_OPT As String)
        Dim Text As String
        Dim l_Line As String = ""
        Dim l_options As claChaineOptions
        Dim l_Param As Boolean
        Dim l_cle As Short

        Text = ""
        l_options = New claChaineOptions(p_OPT)
        ' Val reads the leading number of the option, so "2" gives 2 (Planning Typé) and text not
        ' starting with a digit gives 0; codes outside 0 to 3 add no profile line.
        l_cle = CShort(Val(l_options.GetOptionString(1, 1)))
        If dico_base.ContainsKey(l_cle) Then
            Text = _bag.Local.GetText(0, "End User Profile : ", "End User Profile : ") & " " & dico_base(l_cle)
        End If

        l_Param = l_options.GetOptionBool(5, 1)
        ' This label skips GetText, so it reads the same in every language.
        l_Line = "Planning Patrimonial : " & f_Boolean_ToString(l_Param)
        StringTools.ConcatNewLine(Text, l_Line)

        Return Text

    End Function
End Class
