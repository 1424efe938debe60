''' <summary>Logiciel tableur choisi par l'utilisateur pour les exportations</summary>
Public Enum eVSLogicielTableur
    Excel = 0
    OpenOffice_Calc = 1
    xlsOpenOffice = OpenOffice_Calc
End Enum

''' <summary>Paramètres du tableur, conservés dans le fichier de paramètres de l'utilisateur</summary>
Public Class claTableurSettings

    Const SECTION_TABLEUR As String = "tableur"
    Const CLE_LOGICIEL As String = "logiciel"

    Private ReadOnly _xmlManager As claXmlIniManager

    ''' <summary>Logiciel tableur utilisé pour les exportations</summary>
    Public Property Logiciel As eVSLogicielTableur = eVSLogicielTableur.Excel

    Public Sub New(ByVal p_XmlManager As claXmlIniManager)
        _xmlManager = p_XmlManager
    End Sub

    ''' <summary>Lit le tableur choisi (Excel si aucun ou inconnu)</summary>
    Public Sub Load(ByVal p_Language As String)
        Dim l_valeur As Integer
        If Integer.TryParse(_xmlManager.GetValue(SECTION_TABLEUR, CLE_LOGICIEL, ""), l_valeur) AndAlso [Enum].IsDefined(GetType(eVSLogicielTableur), l_valeur) Then
            Logiciel = CType(l_valeur, eVSLogicielTableur)
        Else
            Logiciel = eVSLogicielTableur.Excel
        End If
    End Sub

    ''' <summary>Reporte le tableur choisi dans le fichier de paramètres (enregistré par claXmlIniManager.Save)</summary>
    Public Sub Update()
        _xmlManager.SetValue(SECTION_TABLEUR, CLE_LOGICIEL, CInt(Logiciel).ToString())
    End Sub

End Class
