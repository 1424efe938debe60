Imports System.ComponentModel
Imports Volume_Licence_Administration

Namespace Global.VLA_AppData

    ''' <summary>Enumérations du programme</summary>
    Public Module modAppData_enums

        ''' <summary>Mode d'ouverture d'un formulaire de saisie</summary>
        Public Enum eModeSaisie
            ''' <summary>
            ''' Values are numbered from 0 in declared order: Ajout is 0 and Modifier is 3.
            ''' </summary>
            Ajout
            Edition
            EditionService
            Modifier
        End Enum

        ''' <summary>Type d'une ligne de licence</summary>
        Public Enum eType
            ''' <summary>
            ''' Temporaire is 0, Permanent 1 and Hors_Contexte 2.
            ''' </summary>
            Temporaire
            Permanent
            Hors_Contexte
        End Enum

        ''' <summary>Formats d'export de la liste des licences nommées (Attribut_Source = extension du fichier)</summary>
        Public Enum eTypeExportFichier
            ''' <summary>
            ''' BuildExportMenu turns each value, in order, into one menu entry, using Description
            ''' as the fallback caption and Attribut_Localisation as the text code. Tableur and
            ''' TEXTCONTROL carry no Attribut_Source, and both CSV formats share the csv extension,
            ''' differing only in separator.
            ''' </summary>
            <Description("Tableur"), Attribut_Localisation("eTypeExportFichier_Tableur")> Tableur
            <Description("Fichier Excel (*.xlsx)"), Attribut_Localisation("eTypeExportFichier_XLSX"), Attribut_Source("xlsx")> XLSX
            <Description("Texte séparé par des tabulations (*.txt)"), Attribut_Localisation("eTypeExportFichier_TXT_tab"), Attribut_Source("txt")> TXT_tab
            <Description("CSV séparé par des points-virgules (*.csv)"), Attribut_Localisation("eTypeExportFichier_CSV_pointvirgule"), Attribut_Source("csv")> CSV_pointvirgule
            <Description("CSV séparé par des virgules (*.csv)"), Attribut_Localisation("eTypeExportFichier_CSV_virgule"), Attribut_Source("csv")> CSV_virgule
            <Description("Ouvrir dans le tableur"), Attribut_Localisation("eTypeExportFichier_TEXTCONTROL")> TEXTCONTROL
        End Enum

    End Module

End Namespace
