''' <summary>
''' Constantes de traduction (clés de localisation, masquées) et noms des colonnes de jetons de la grille des licences nommées.
''' </summary>
Public Module claTraduction

    ' Colonnes de jetons : <NumOption>_jeton_permanent / <NumOption>_jeton_temporaire
    Public Const CL_ITEM_JET As String = "jeton_permanent"
    ''' <summary>
    ''' Appended after "_" to an option number, this gives the temporary-token column name: option 3
    ''' becomes "3_jeton_temporaire". The controller's COLONNE_TEMPORAIRE_INDIVIDUELLE is built from
    ''' it, so renaming it renames those display columns.
    ''' </summary>
    Public Const CL_ITEM_TEMP As String = "jeton_temporaire"

    ' frmPasswordLicenceNommee
    Public Const cnsTransUnit_005 As String = ""
    ''' <summary>
    ''' Visual Basic constants are copied into each calling assembly at build time, so a changed
    ''' value takes effect in another assembly only after that assembly is rebuilt.
    ''' </summary>
    Public Const cnsTransUnit_022 As String = ""
    Public Const cnsTransUnit_068 As String = ""
    Public Const cnsTransUnit_071 As String = ""
    Public Const cnsTransUnit_075 As String = ""
    Public Const cnsTransUnit_080 As String = ""
    Public Const cnsTransUnit_081 As String = ""
    Public Const cnsTransUnit_085 As String = ""
    Public Const cnsTransUnit_086 As String = ""
    Public Const cnsTransUnit_087 As String = ""
    Public Const cnsTransUnit_099 As String = ""
    Public Const cnsTransUnit_105 As String = ""
    Public Const cnsTransUnit_111 As String = ""
    Public Const cnsTransUnit_134 As String = ""
    Public Const cnsTransUnit_150 As String = ""
    Public Const cnsTransUnit_157 As String = ""
    Public Const cnsTransUnit_165 As String = ""

    ' frmPasswordCheckvsw
    Public Const my_ecran_Explorateur As String = ""
    Public Const my_ecran_Password As String = ""
    Public Const my_ecran_frmSaisie_Serveur_Cache As String = ""
    Public Const my_element_bnCancel As String = ""
    Public Const my_element_bnOK As String = ""
    Public Const my_element_password As String = ""
    Public Const my_element_titre As String = ""

End Module
