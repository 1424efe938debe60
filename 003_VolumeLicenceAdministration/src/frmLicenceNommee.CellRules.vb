Imports Volume_Licence_Administration.ResourceIds
Imports Volume_Licence_Administration.claTraduction
Imports Volume_Licence_Administration.VS_Enumerations
Imports CalreVo.Controls
Imports System.Windows.Forms
Imports System.ComponentModel
Imports CalreVo.Kernel
Imports CalreVo.Sgbd
Imports CalreVo.Constantes
Imports CalreVo.Sgbd.VSConstantes
Imports System.Runtime.InteropServices

Partial Public Class frmLicenceNommee
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Configuration de l'objet DataGridViewCell suivant le ColumnIndex de la cellule
    ''' </summary>
    Private Sub UpdateCellEditability(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim ColumnIndex_JetonPermanent As Integer

        ResultsGrid.Rows(RowIndex).Cells(ColumnIndex).ReadOnly = False

        'jeton permanent
        Select Case CBool(ResultsGrid.Columns(ColumnIndex).DataPropertyName.EndsWith("jeton_permanent"))
            Case True
                '---------------------------------------------
                '--- on en deduit qu'il s'agit du jeton permanent, on le rend grisé si le jeton permanent existe pour l'utilisateur
                '---------------------------------------------

                'on remonte l'ID de la colonne jeton permanent
                ColumnIndex_JetonPermanent = FindColumnIndex(True, ResultsGrid.Columns(ColumnIndex).DataPropertyName)


                If ColumnIndex_JetonPermanent >= 0 Then

                    If CBool(ResultsGrid.Rows(RowIndex).Cells(ColumnIndex_JetonPermanent).Value) Then
                        ResultsGrid.Rows(RowIndex).Cells(ColumnIndex).ReadOnly = True
                    End If

                End If

            Case Else
                '--- on en deduit qu'il s'agit du jeton temporaire
                If ResultsGrid.Columns(ColumnIndex).DataPropertyName.EndsWith(CL_ITEM_TEMP) Then

                    ColumnIndex_JetonPermanent = FindColumnIndex(False, ResultsGrid.Columns(ColumnIndex).DataPropertyName)

                    If ColumnIndex_JetonPermanent >= 0 Then

                        If CBool(ResultsGrid.Rows(RowIndex).Cells(ColumnIndex_JetonPermanent).Value) Then
                            ResultsGrid.Rows(RowIndex).Cells(ColumnIndex).ReadOnly = True
                        End If


                    End If

                End If

        End Select
    End Sub


    ''' <summary>
    ''' Vérifie si une cellule éditable peut être validée et sauvegardée
    ''' </summary>
    Private Function ValidateLicenceCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Dim CheckExiste As Integer
        Dim NumUtilisation As String, NumImmob As String


        Try

            If ColumnIndex < _firstEditableColumn Then

                NumUtilisation = GetNumUtilisation(RowIndex)

                NumImmob = GetNumImmob(RowIndex)

                CheckExiste = _licenceController.Licence_Existe(CInt(ResultsGrid.Rows(RowIndex).Cells(_idColumn).Value), NumUtilisation, NumImmob)

                If CheckExiste = 1 Then

                    MessageBox.Show(_licenceBag.Local.GetText(IdRes, "sessioninfo", "existtraitinterdit"))

                    Return False
                ElseIf CheckExiste = 2 Then
                    MessageBox.Show(_licenceBag.Local.GetText(IdRes, "sessioninfo", "existtraitinterdit"))
                    Return False

                End If

            ElseIf ResultsGrid.EditingControl IsNot Nothing Then

                '--- Gestion autorisé ou non à modifier les informations
                If CType(ResultsGrid.EditingControl, VsDataGridViewCheckBoxEditingControl).Checked AndAlso Not _licenceController.EstJetonDisponible(Not IsEditableColumn(ResultsGrid.Columns(ColumnIndex).Index), ParseLeadingInt(ResultsGrid.Columns(ColumnIndex).DataPropertyName)) Then

                    Return False
                End If

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Renvoie le N° d'utilisation pour le RowIndex en paramètre.
    ''' </summary>
    Private Function GetNumUtilisation(ByVal RowIndex As Integer) As String
        GetNumUtilisation = String.Empty
        If Not IsDBNull(ResultsGrid.Rows(RowIndex).Cells(1).Value) Then
            GetNumUtilisation = CType(ResultsGrid.Rows(RowIndex).Cells(1).Value, String)
        End If
    End Function


    ''' <summary>
    ''' Renvoie l'immobilisation pour le rowIndex en paramètre.
    ''' </summary>
    Private Function GetNumImmob(ByVal RowIndex As Integer) As String
        GetNumImmob = String.Empty
        If Not IsDBNull(ResultsGrid.Rows(RowIndex).Cells(2).Value) Then
            GetNumImmob = CType(ResultsGrid.Rows(RowIndex).Cells(2).Value, String)
        End If
    End Function

    ''' <summary>
    ''' Renvoie la valeur numérique de la DPN avant le "_".
    ''' </summary>
    Private Function ParseLeadingInt(ByVal DPN As String) As Integer
        Dim index As Integer = DPN.IndexOf("_")
        Return Integer.Parse(DPN.Substring(0, index))
    End Function

    ''' <summary>
    ''' Renvoie l'ID de la colonne permanente ou temporaire correspondant à la DPN passée en paramètre
    ''' </summary>
    Private Function FindColumnIndex(ByVal IsColumnPermanent As Boolean, ByVal DPN As String) As Integer

        Dim currColumn As VSDataGridViewColumn
        Dim index As Integer
        Dim DPNToFind As String

        FindColumnIndex = -1

        index = DPN.IndexOf("_")

        DPNToFind = CStr(Integer.Parse(DPN.Substring(0, index)) & "_" & IIf(IsColumnPermanent, CL_ITEM_TEMP, CL_ITEM_JET))

        For Each currColumn In ResultsGrid.Columns


            If currColumn.DataPropertyName = DPNToFind Then
                FindColumnIndex = CInt(CInt(currColumn.Index))
                Exit Function
            End If

        Next
    End Function

    ''' <summary>
    ''' Verifie si la colonne clé est pemanent ou non
    ''' selon le nom de la colonne passé en paramètre
    ''' </summary>
    Private Function IsEditableColumn(ByVal columnIndex As Integer) As Boolean

        Select Case CBool(ResultsGrid.Columns(columnIndex).DataPropertyName.EndsWith("jeton_permanent"))
            Case True
                IsEditableColumn = True
            Case Else
                IsEditableColumn = False
        End Select

    End Function


    ''' <summary>
    ''' Renvoie si les deux cellules obligatoires de la ligne sont renseignées
    ''' </summary>
    Private Function HasRequiredFields(ByVal rowIndex As Integer) As Boolean
        If GetNumUtilisation(rowIndex).Trim.Length <> 0 Then

            If GetNumImmob(rowIndex).Trim.Length <> 0 Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Seltionne l'ensemble des lignes du numéro de poste selectionné
    ''' </summary>
    Private Sub SelectRowByLicence(ByVal numPoste As Integer)


        Dim row As DataGridViewRow

        For Each row In ResultsGrid.Rows
            If row.Cells(_idColumn).Value = numPoste Then

                ResultsGrid.RowSelectionAdd(row.Index)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Renvoie si il existe une ligne sélectionnée sur le type de poste passé en paramètre
    ''' </summary>
    Private Function HasSelectedRowOfType(ByVal typeSelected As eType) As Boolean
        Dim row As DataGridViewRow
        For Each row In ResultsGrid.SelectedRows


            Select Case typeSelected

                Case eType.Temporaire
                    If CBool(row.Cells(_temporaryColumn).Value) Then
                        Return True
                    End If

                Case eType.Permanent
                    If CBool(Not row.Cells(_temporaryColumn).Value) Then
                        Return True
                    End If
                Case eType.Hors_Contexte
                    If CBool(row.Cells(_outOfQuotaColumn).Value) Then
                        Return True
                    End If
            End Select

        Next

        Return False
    End Function

    ''' <summary>
    ''' Renvoie si la case de la cellule passée en paramètre est cochée
    ''' </summary>
    Private Function IsCellChecked(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Boolean
        If columnIndex > -1 AndAlso columnIndex < ResultsGrid.ColumnCount Then
            Return Boolean.Parse(CStr(ResultsGrid.Rows(rowIndex).Cells(columnIndex).Value))
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rend la cellule passée en paramètre non modifiable et la décoche
    ''' </summary>
    Private Sub ResetCellState(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        If columnIndex > -1 AndAlso columnIndex < ResultsGrid.ColumnCount Then
            ResultsGrid.Rows(rowIndex).Cells(columnIndex).ReadOnly = True
            ResultsGrid.Rows(rowIndex).Cells(columnIndex).Value = False
        End If
    End Sub

    ''' <summary>
    ''' Mémorise l'ID de la colonne suivant son code et son groupe
    ''' </summary>
    Private Sub StoreColumnIndex(ByVal fieldCode As Integer, ByVal secondGroup As Boolean, ByVal columnIndex As Integer)
        If _namedLicence.LIC_IL = 1 Then
            If secondGroup Then
                If fieldCode = 7 Then
                    _columnIndexes(2) = columnIndex
                ElseIf fieldCode = 13 Then
                    _columnIndexes(3) = columnIndex
                End If
            Else
                If fieldCode = 7 Then
                    _columnIndexes(0) = columnIndex
                ElseIf fieldCode = 13 Then
                    _columnIndexes(1) = columnIndex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applique les règles de dépendance entre les colonnes mémorisées pour la ligne
    ''' </summary>
    Private Sub ApplyColumnRules(ByVal rowIndex As Integer)
        If _namedLicence.LIC_IL = 1 Then
            If Not IsCellChecked(rowIndex, _columnIndexes(0)) Then
                ResetCellState(rowIndex, _columnIndexes(1))
                If Not IsCellChecked(rowIndex, _columnIndexes(2)) Then
                    ResetCellState(rowIndex, _columnIndexes(3))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ouvre la licence de la ligne double-cliquée
    ''' </summary>
    Private Sub OnCellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles ResultsGrid.CellMouseDoubleClick
        If e.RowIndex >= 0 Then
            Try
                If e.ColumnIndex < _firstEditableColumn AndAlso Not ResultsGrid.Rows(e.RowIndex).Cells(_deleteColumnIndex).Value Then
                    If HasRequiredFields(e.RowIndex) Then
                        EditSelectedLicence(e.RowIndex)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Couleur de fond de la cellule suivant sa valeur
    ''' </summary>
    Private Sub OnCellFormatting(ByRef sender As Object, ByRef e As VSDataGridViewCellFormatEventArg) Handles ResultsGrid.CellHeaderFormating
        Try
            If e.ColumnIndex = _colorColumn Then
                Select Case ResultsGrid.Rows(e.RowIndex).Cells(_colorColumn).Value
                    Case ""
                        e.CellStyle.BackColor = Color.LightGray
                    Case ""
                        e.CellStyle.BackColor = Color.White
                    Case ""
                        e.CellStyle.BackColor = Color.FromArgb(128, 204, 255)
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
