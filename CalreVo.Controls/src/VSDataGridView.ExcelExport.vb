' Exports the grid's contents to a new Excel workbook through late-bound COM automation, reusing a
' running Excel instance or starting a new one. The export type picks which sheet builder fills
' the first worksheet. Type 0 leaves the workbook open on screen. Type 1 saves it to the given
' file when one is named, then closes it. Flags set along the way decide in the Finally block
' whether Excel is quit or shown again, and each failure is reported in a message box and returns
' False.
#Region "Imports"

Imports System.Drawing.Imaging
Imports System.IO

#End Region

Partial Public Class VSDataGridView
    Inherits System.Windows.Forms.DataGridView

    Private n As Integer


#Region "Functions/Sub"

#Region "Export Excel / Save as PDF"

    Private Function f_Excel_Export(ByVal p_TypeExport As Byte, ByVal p_Fichier As String) As Boolean


        Const c_Function As String = "VSDATAGRIDVIEW - Export Excel"


        Dim m_Excel As Object
        Dim m_Workbook As Object
        Dim m_Worksheet As Object

        Dim r_SW_Open As Boolean
        Dim r_SW_Close As Boolean

        Dim r_Incorporate As Boolean
        Dim r_IncorporateData As Boolean


        Dim r_Message As String
        Dim r_Result As Boolean


        r_SW_Close = False
        r_SW_Open = False

        r_Incorporate = False
        r_IncorporateData = False


        r_Result = False


        '< Verification impossible d'exporter plus de 256 colonnes >
        If Me.Columns.Count > 256 Then

            r_Message = "Too many columns for Excel. Limit to 256."
            MsgBox(r_Message, MsgBoxStyle.Critical, c_Function)
            Return False

        End If


        '< Patienter ... >
        Cursor.Current = Cursors.WaitCursor


        '< Test si une instance est déjà ouverte >
        Try

            ' GetObject with no path attaches to an already running Excel and throws if none
            ' exists, which falls through to starting a new one.
            m_Excel = GetObject(, "Excel.Application")

        Catch

            Try

                '< Ouverture d'une connexion Excell >
                m_Excel = CreateObject("Excel.Application")
                ' Marks the instance as started here, so the cleanup quits only an Excel this
                ' method launched.
                r_SW_Open = True

            Catch

                m_Excel = Nothing

                'Echec de connexion a Excell
                Cursor.Current = Cursors.Default
                r_Message = "Excel has failed to start"
                MsgBox(r_Message, MsgBoxStyle.Critical, c_Function)

                Return False

            End Try

        End Try


        '< Masquage du tableur Excell >
        Try

            ' Excel is hidden with screen updates off while the sheet is built, so the user sees
            ' no intermediate drawing.
            m_Excel.visible = False
            m_Excel.ScreenUpdating = False

            '< Creation d'un Workbook la vue >
            m_Workbook = m_Excel.Workbooks.Add

            m_Worksheet = m_Workbook.Worksheets(1)


            '< Routage selon le type d'export >
            Select Case p_TypeExport

                ' Any value other than 0 or 1 sets neither flag, so the workbook is closed unsaved
                ' and the method still returns True.
                Case 0    ' Capture impression

                    '< Creation de la Feuille page >
                    f_Excel_Sheet(m_Worksheet)

                    r_Incorporate = True

                Case 1   ' Capture donnees

                    '< Creation de la Feuille datas >
                    f_Excel_SheetData(m_Worksheet)

                    r_IncorporateData = True

            End Select


            '< Gestion de la sauvegarde du classeur et nettoyage des feuilles >
            If Not r_IncorporateData = Nothing AndAlso Not String.IsNullOrEmpty(p_Fichier) Then

                ' Because a Boolean compared with Nothing is compared with False, saving happens
                ' only for a data export with a non-empty file name; an existing file is deleted
                ' first so SaveAs writes to a free path.
                If System.IO.File.Exists(p_Fichier) Then

                    System.IO.File.Delete(p_Fichier)

                End If

                m_Workbook.SaveAs(p_Fichier)

            End If

            '< Affichae du tableur Excell >
            If r_Incorporate Then

                m_Excel.ScreenUpdating = True
                ' -4140 and -4143 are Excel's minimized and normal window states, so a minimized
                ' Excel is restored for the print-capture workbook.
                If m_Excel.WindowState = -4140 Then
                    m_Excel.WindowState = -4143
                End If

            Else
                ' The workbook is closed without saving again, since any named file was already
                ' written above.
                m_Workbook.close(False)
            End If


            r_Result = True


        Catch ex As Exception

            r_Message = "Internal Error : Export Excel" & vbCrLf & ex.Message
            MsgBox(r_Message, MsgBoxStyle.Critical, c_Function)


        Finally

            Try
                '< Fermeture de la fenetre Excel >
                If Not r_Incorporate And r_SW_Open Then

                    ' Excel is quit only when this method started it and left nothing on screen;
                    ' an instance that was already running is made visible again instead, whatever
                    ' the export type.
                    m_Excel.quit()

                Else

                    m_Excel.visible = True
                    m_Excel.ScreenUpdating = True
                End If


            Catch

            End Try

            'release resource
            m_Worksheet = Nothing
            m_Workbook = Nothing
            m_Excel = Nothing


            '< Changement du curseur >
            Cursor.Current = Cursors.Default

        End Try
        Return r_Result

    End Function

#End Region


#End Region

End Class
