' Fills a late-bound Excel worksheet from the grid's export-visible columns, and also drives an
' OpenOffice Calc export through COM automation. The Excel writer places optional title, subtitle
' and extra title lines, then column headers, the data rows, and per-column number formats. The
' shared helpers turn row and column numbers into A1-style range text for the writer. The
' OpenOffice export opens a hidden Calc document, hands it to f_OpenOffice_Sheet or saves it, then
' shows or closes it. _Phase_Tableur records the current step so error messages can name where the
' export stopped.
Imports System.IO
Imports System.Runtime.InteropServices
Imports CalreVo.CSDev
Imports ClosedXML.Excel
Imports System.ComponentModel.Design

Partial Public Class VSDataGridView
    Inherits DataGridView

    ' Message pour l'export tableur

    ' Index des colonnes décalées

    ' Export Excel Excel
    Private Sub f_Excel_SheetData(ByVal p_ExcelSheet As Object)

        Dim m_Index_Ligne As Int32
        Dim m_Index_Colonne As Int32
        Dim m_Premiere_Ligne As Int32
        Dim m_Max_Ligne As Int32

        Dim m_Style As Object
        Dim m_Cell As Object
        Dim m_Plage As String
        Dim m_ColonneExcel As VSDataGridViewColumn

        Dim m_FormatInteger As String
        Dim m_FormatDecimal As String
        Dim m_Formatter As String
        Dim m_TextLine As String
        Dim m_StrDecimalSeparator As String

        Dim m_StrGroupSeparator As String

        Dim m_ColonneDg As VSDataGridViewColumn
        Dim m_Value As Object

        Dim m_Intervalle_Cellule As Int32
        Dim m_NombreColonnes As Int32

        Dim m_IdBorder As Int32

        ' The separators come from the current culture because formats are assigned through
        ' NumberFormatLocal, which expects local conventions; with en-US the integer format
        ' becomes "#,##0;-#,##0;0" (positive; negative; zero).
        m_StrDecimalSeparator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        m_StrGroupSeparator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        m_FormatInteger = "#" & m_StrGroupSeparator & "##0;-#" & m_StrGroupSeparator & "##0;0"

        ' Must run before the loops below, which all read _DisplayIndexTable to visit columns in
        ' display order.
        Call GetDisplayIndexTable()

        m_Index_Ligne = 1
        m_Index_Colonne = 1
        m_Premiere_Ligne = 1
        ' This count sets the right edge of the merged title and subtitle ranges, which start at
        ' column 2; with 5 visible columns the title range is "B1:E1".
        m_Intervalle_Cellule = GetVisibleColumnsCount()

        ' Mise en page : Si Titre
        If (Not _Title.Equals("")) Then
            m_Premiere_Ligne = m_Premiere_Ligne + 1
            p_ExcelSheet.Range(f_Excel_GetRangeText(1, 2, 1, m_Intervalle_Cellule)).Merge()
            m_Cell = p_ExcelSheet.Cells(1, 2)
            m_Cell.Value = _Title
            m_Cell.Font.Bold = True
            m_Cell.HorizontalAlignment = -4108

            ' Couleurs
            m_Style = p_ExcelSheet.range(f_Excel_GetRangeText(1, 2, 1, m_Intervalle_Cellule))
            ' Each border index from 7 through 10 gets the same line style and weight on the
            ' merged title range.
            For m_IdBorder = 7 To 10
                m_Style.borders(m_IdBorder).linestyle = 1
                m_Style.borders(m_IdBorder).weight = -4138
            Next

        End If

        ' Mise en page : Si SousTitre
        If (Not _SubTitle.Equals("")) Then
            p_ExcelSheet.Range(f_Excel_GetRangeText(3, 2, 3, m_Intervalle_Cellule)).Merge()
            m_Cell = p_ExcelSheet.Cells(3, 2)
            m_Cell.Value = _SubTitle
            m_Cell.Font.Bold = True
            m_Cell.HorizontalAlignment = -4108
            ' Set absolutely, so the subtitle always sits on row 3 and the next content starts on
            ' row 4 whether or not a title exists.
            m_Premiere_Ligne = 4
        End If

        ' Each extra line goes in column 2 and pushes the header row down by one.
        For Each m_TextLine In _lstTitleLine

            m_Cell = p_ExcelSheet.Cells(m_Premiere_Ligne, 2)
            m_Cell.Value = m_TextLine
            m_Cell.Font.Bold = False
            m_Premiere_Ligne = m_Premiere_Ligne + 1

        Next

        ' Leaves one blank row between the extra title lines and the column headers. With a title,
        ' a subtitle and two lines, the header lands on row 7.
        If (_lstTitleLine.Count > 0) Then
            m_Premiere_Ligne = m_Premiere_Ligne + 1
        End If

        ' Entete de colonnes
        m_Max_Ligne = RowCount + m_Premiere_Ligne
        m_Index_Colonne = 0

        ' Sheet columns are numbered from 1 over exportable columns only, so a column excluded
        ' from export leaves no gap; headers start in column 1 while the title block starts in
        ' column 2.
        For m_Index_Colonne_DG = 0 To Me.Columns.Count - 1

            m_ColonneDg = Columns(_DisplayIndexTable(m_Index_Colonne_DG))

            If (m_ColonneDg.ExportVisible) Then

                m_Index_Colonne += 1
                p_ExcelSheet.Cells(m_Premiere_Ligne, m_Index_Colonne).value = m_ColonneDg.HeaderText

            End If

        Next

        m_NombreColonnes = m_Index_Colonne
        m_Plage = f_Excel_GetRangeText(m_Premiere_Ligne, 1, m_Premiere_Ligne, m_NombreColonnes)

        m_Style = p_ExcelSheet.range(m_Plage)
        ' Names the header range "fields" through the range object's name property.
        m_Style.name = "fields"

        ' Grid row i lands on sheet row m_Premiere_Ligne + i + 1, directly under the header.
        For m_Index_Ligne_DG = 0 To RowCount - 1

            m_Index_Colonne = 0

            For m_Index_Colonne_DG = 0 To Me.Columns.Count - 1

                m_ColonneDg = Columns(_DisplayIndexTable(m_Index_Colonne_DG))

                ' Colonne Exportables
                If (m_ColonneDg.ExportVisible) Then

                    ' Item takes the column index first, mapped through the display table so
                    ' values line up with the headers written above.
                    m_Value = Me.Item(_DisplayIndexTable(m_Index_Colonne_DG), m_Index_Ligne_DG).Value

                    If (TypeOf (m_ColonneDg) Is VSDataGridViewColumn) Then

                        ' Colonne Excel V2 ?
                        m_ColonneExcel = m_ColonneDg

                        ' Conversion date Null -> Blanc
                        If (m_ColonneExcel.ColumnType = eTextBoxColumnType.Date) Then

                            ' A database null or MinDate marks a missing date, so the cell is left blank.
                            If IsDBNull(m_Value) OrElse (m_Value = m_ColonneExcel.MinDate) Then
                                ' OrElse ensures a DBNull value is never compared with MinDate.
                                m_Value = ""
                            End If

                        End If

                        ' The sheet column advances only when a cell is written, keeping data
                        ' under its matching header.
                        m_Index_Colonne = m_Index_Colonne + 1

                        p_ExcelSheet.Cells(m_Premiere_Ligne + m_Index_Ligne_DG + 1, m_Index_Colonne).value = m_Value

                    End If

                End If

            Next

        Next

        ' Third pass: formats each exportable column over its data range, from the row below the
        ' header to m_Max_Ligne.
        m_Index_Colonne = 0

        For m_Index_Colonne_DG = 0 To Me.Columns.Count - 1

            m_ColonneDg = Columns(_DisplayIndexTable(m_Index_Colonne_DG))

            ' Colonne Exportables
            If (m_ColonneDg.ExportVisible) Then

                m_Index_Colonne = m_Index_Colonne + 1

                If (TypeOf (m_ColonneDg) Is VSDataGridViewColumn) Then

                    m_ColonneExcel = m_ColonneDg

                    ' Zone de donnees
                    m_Plage = f_Excel_GetRangeText(m_Premiere_Ligne + 1, m_Index_Colonne, m_Max_Ligne, m_Index_Colonne)

                    ' Colonne Excel V2 ?
                    m_Style = p_ExcelSheet.range(m_Plage)

                    ' Integer columns and Decimal columns with no digits share the integer format,
                    ' Date columns only get an alignment, and any other type keeps the sheet
                    ' defaults.
                    Select Case m_ColonneExcel.ColumnType
                        Case eTextBoxColumnType.Integer
                            m_Style.NumberFormatlocal = m_FormatInteger

                        Case eTextBoxColumnType.Decimal

                            If (m_ColonneExcel.DecimalDigits > 0) Then

                                ' With 2 digits under en-US this gives ".00", so the format is
                                ' "#,##0.00;-#,##0.00;0.00".
                                m_FormatDecimal = m_StrDecimalSeparator & StrDup(m_ColonneExcel.DecimalDigits, "0")
                                m_Formatter = "#" & m_StrGroupSeparator & "##0" & m_FormatDecimal & ";-#" & m_StrGroupSeparator & "##0" & m_FormatDecimal & ";0" & m_FormatDecimal
                                m_Style.NumberFormatlocal = m_Formatter
                            Else

                                m_Style.NumberFormatlocal = m_FormatInteger

                            End If

                        Case eTextBoxColumnType.Date

                            m_Style.HorizontalAlignment = -4131

                    End Select

                End If

                ' AutoFit on the row-1 cell's EntireColumn sizes the whole column, including
                ' header and data.
                m_Cell = p_ExcelSheet.Cells(1, m_Index_Colonne)
                m_Cell.EntireColumn.AutoFit()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds A1-style text from two corners; (1, 2, 1, 5) gives "B1:E1".
    ''' </summary>
    Public Shared Function f_Excel_GetRangeText(ByVal p_Cell1_Row As Int32, ByVal p_Cell1_Column As Int32, ByVal p_Cell2_Row As Int32, ByVal p_Cell2_Column As Int32) As String

        Return f_Excel_ColumnNumber_2_Letter(p_Cell1_Column) & p_Cell1_Row.ToString() & ":" & f_Excel_ColumnNumber_2_Letter(p_Cell2_Column) & p_Cell2_Row.ToString()

    End Function

    Public Shared Function f_Excel_ColumnNumber_2_Letter(ByVal p_ColumnNumber As Int32) As String

        Dim l_Lettre As String
        l_Lettre = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        ' Columns 1 to 26 map to one letter; 3 gives "C".
        If (p_ColumnNumber <= 26) Then
            Return l_Lettre.Substring(p_ColumnNumber - 1, 1)
        End If

        ' Shifts to zero-based for the two-letter form: 28 becomes 27, Int(27 / 26) - 1 = 0 gives
        ' "A" and 27 Mod 26 = 1 gives "B", so "AB". This covers up to 702 ("ZZ"); a number outside
        ' 1 to 702 makes Substring throw.
        p_ColumnNumber = p_ColumnNumber - 1

        Return l_Lettre.Substring(Int(p_ColumnNumber / 26) - 1, 1) + l_Lettre.Substring(p_ColumnNumber Mod 26, 1)

    End Function

    Public Sub ExportOpenOffice()

        ' Type 0 with no file: fills the sheet and leaves Calc visible.
        f_OpenOffice_Export(0, "")

    End Sub

    Private Function f_OpenOffice_Export(ByVal p_TypeExport As Byte, ByVal p_Fichier As String) As Boolean

        ' Type 0 fills the sheet and shows it; type 1 skips filling and, given a path, saves then
        ' closes. Returns True on success or when a step event cancels, False if the service
        ' cannot be created or an exception occurs.
        Const c_Message As String = "VSDATAGRIDVIEW - Export OpenOffice"
        Const c_ServiceManager As String = "com.sun.star.ServiceManager"
        Const c_Desktop As String = "com.sun.star.frame.Desktop"

        ' V2 (Voir tableau de codes)

        Dim l_Oo_Desktop As Object = Nothing
        Dim l_Oo_ServiceManager As Object = Nothing

        Dim l_Oo_Sheet As Object = Nothing
        Dim l_Oo_Sheets As Object = Nothing ' V2

        Dim l_Msg As String
        Dim l_Service_Connect As Boolean
        Dim l_Ok_Livre As Boolean
        Dim l_Ok_Feuille As Boolean

        Dim l_Apercu As Boolean

        Dim l_Properties() As Object

        Dim l_IsError As Boolean

        l_Service_Connect = False
        l_Ok_Livre = False
        l_Ok_Feuille = False
        l_Apercu = False
        l_IsError = False
        l_Properties = Nothing

        _Phase_Tableur = "Init"

        ' A False from the step event ends the export before any COM object exists, and the method
        ' returns True.
        If (Not f_Fire_StepEvent(5, _ExportStartStepMessage)) Then
            l_IsError = True
            Return True
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Connecte au service d'automation OO

        _Phase_Tableur = "Create ServiceManager"

        Try
            ' Late-bound creation by ProgID; on failure the cursor is reset and False is returned
            ' before the Finally block below is reached.
            l_Oo_ServiceManager = CreateObject(c_ServiceManager)
            l_Service_Connect = True
        Catch ex As Exception
            l_Oo_ServiceManager = Nothing
            Cursor.Current = Cursors.Default
            l_Msg = "OpenOffice has failed to start"
            MsgBox(l_Msg, MsgBoxStyle.Critical, c_Message)
            Return False
        End Try

        Try

            ' Crée un pointeur sur la méthode createInstance de l'objet ServiceManager
            _Phase_Tableur = "Create Desktop"
            l_Oo_Desktop = l_Oo_ServiceManager.createInstance(c_Desktop)

            ' Ajout du livre vide

            _Phase_Tableur = "Add Book"

            ' One PropertyValue, Hidden = True, so the new document stays invisible until the
            ' Finally block shows it.
            ReDim l_Properties(0)

            l_Properties(0) = l_Oo_ServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")

            l_Properties(0).Name = "Hidden"
            l_Properties(0).value = True

            ' "private:factory/scalc" with target "_blank" opens a new empty spreadsheet in a new
            ' frame.
            l_Oo_Sheets = l_Oo_Desktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, l_Properties)
            l_Oo_Sheet = l_Oo_Sheets.getSheets().getByIndex(0) ' V2
            l_Oo_Sheet.Name = "Export" ' V2

            ' Suspends view refreshes while the sheet is filled; each path that shows the document
            ' calls UnlockControllers afterwards.
            l_Oo_Sheets.LockControllers()

            Select Case p_TypeExport

                Case 0

                    If (Not f_OpenOffice_Sheet(l_Oo_ServiceManager, l_Oo_Sheets, l_Oo_Sheet)) Then ' V2
                        l_IsError = True
                        ' Returning inside Try still runs Finally, which sees l_IsError and closes
                        ' the document and the Desktop.
                        Return True
                    End If

                    l_Ok_Feuille = True

                Case 1

                    l_Ok_Livre = True

            End Select

            ' Sauvegarde de fichier

            If (l_Ok_Livre) Then

                If (Not String.IsNullOrEmpty(p_Fichier)) Then

                    _Phase_Tableur = "Save File"

                    ' A cancel at step 95 takes the same error path, so nothing is written.
                    If (Not f_Fire_StepEvent(95, _ExportWriteStepMessage)) Then

                        l_IsError = True
                        Return True

                    Else

                        ' Any existing file is deleted first so SaveAs writes to a free path.
                        If (File.Exists(p_Fichier)) Then
                            File.Delete(p_Fichier)
                        End If

                        l_Oo_Sheets.SaveAs(p_Fichier)

                    End If

                End If

            End If

            ' Reached only when nothing threw; after an exception l_Apercu stays False.
            l_Apercu = True

        Catch
            ' The message names the step held in _Phase_Tableur.
            l_Msg = "Internal Error : Export OpenOffice" & vbCrLf & "-->" & _Phase_Tableur
            MsgBox(l_Msg, MsgBoxStyle.Critical, c_Message)
        Finally

            ' The empty Catch lets a failure while closing or showing still fall through to the
            ' COM releases below.
            Try
                If (l_IsError) Then

                    l_Oo_Sheets.close()

                    If (l_Service_Connect) Then
                        l_Oo_Desktop.Terminate()
                    Else
                        l_Oo_Sheets.getCurrentController().getFrame().getContainerWindow().setVisible(True)
                        l_Oo_Sheets.UnlockControllers()
                    End If

                Else

                    ' Only a completed type 0 export leaves Calc open and visible; type 1, any
                    ' other type, or an exception closes the document and terminates the Desktop.
                    If (l_Ok_Feuille) Then

                        _Phase_Tableur = "Show Application"
                        ' Résout le bug d'affichage du démarrage
                        l_Oo_Sheets.getCurrentController().getFrame().getContainerWindow().setVisible(True)
                        l_Oo_Sheets.UnlockControllers()

                    Else

                        l_Oo_Sheets.close()

                        If (l_Service_Connect) Then
                            l_Oo_Desktop.Terminate()
                        End If

                    End If

                End If

            Catch

            End Try

            ' Objects are released from sheet to service manager, each only if set and a COM
            ' object, so steps that never ran are skipped.
            If (Not l_Oo_Sheet Is Nothing) AndAlso Marshal.IsComObject(l_Oo_Sheet) Then
                Marshal.ReleaseComObject(l_Oo_Sheet)
                l_Oo_Sheet = Nothing
            End If

            If (Not l_Oo_Sheets Is Nothing) AndAlso Marshal.IsComObject(l_Oo_Sheets) Then
                Marshal.ReleaseComObject(l_Oo_Sheets)
                l_Oo_Sheets = Nothing
            End If

            If (Not l_Oo_Desktop Is Nothing) AndAlso Marshal.IsComObject(l_Oo_Desktop) Then
                Marshal.ReleaseComObject(l_Oo_Desktop)
                l_Oo_Desktop = Nothing
            End If

            If (Not l_Oo_ServiceManager Is Nothing) AndAlso Marshal.IsComObject(l_Oo_ServiceManager) Then
                Marshal.ReleaseComObject(l_Oo_ServiceManager)
                l_Oo_ServiceManager = Nothing
            End If

            ' Resetting the cursor here covers every path that entered the Try, including the
            ' early returns.
            Cursor.Current = Cursors.Default

        End Try

        Return l_Apercu

    End Function


End Class
