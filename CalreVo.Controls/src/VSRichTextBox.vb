Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

''' <summary>
''' Rich text box that inserts dropped text and file paths at the caret, opens clicked web and mail
''' links, prints across pages, and builds its own right-click edit menu.
''' </summary>
Public Class VSRichTextBox
    Inherits RichTextBox

#Region "Propriétés"

    ''' <summary>
    ''' The menu labels are Shared, so one assignment changes the labels of every instance. They are
    ''' hidden from the designer so they are not written into form code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Cut() As String
        Get
            Return _Msg_Cut
        End Get
        Set(ByVal Value As String)
            _Msg_Cut = Value
        End Set
    End Property
    Private Shared _Msg_Cut As String = ""

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Copy() As String
        Get
            Return _Msg_Copy
        End Get
        Set(ByVal Value As String)
            _Msg_Copy = Value
        End Set
    End Property
    Private Shared _Msg_Copy As String = ""

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Paste() As String
        Get
            Return _Msg_Paste
        End Get
        Set(ByVal Value As String)
            _Msg_Paste = Value
        End Set
    End Property
    Private Shared _Msg_Paste As String = ""

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Delete() As String
        Get
            Return _Msg_Delete
        End Get
        Set(ByVal Value As String)
            _Msg_Delete = Value
        End Set
    End Property
    Private Shared _Msg_Delete As String = ""

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_SelectAll() As String
        Get
            Return _Msg_SelectAll
        End Get
        Set(ByVal Value As String)
            _Msg_SelectAll = Value
        End Set
    End Property
    Private Shared _Msg_SelectAll As String = ""
#Region " Utiles pour impression "
    <StructLayout(LayoutKind.Sequential)> _
            Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
            Private Structure CHARRANGE
        Dim cpMin As Integer         ' First character of range (0 for start of doc)
        Dim cpMax As Integer         ' Last character of range (-1 for end of doc)
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
            Private Structure FORMATRANGE
        Dim hdc As IntPtr            ' Actual DC to draw on
        Dim hdcTarget As IntPtr      ' Target DC for determining text formatting
        Dim rc As RECT               ' Region of the DC to draw to (in twips)
        Dim rcPage As RECT           ' Region of the whole DC (page size) (in twips)
        Dim chrg As CHARRANGE        ' Range of text to draw (see above declaration)
    End Structure
    <DllImport("USER32", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SendMessage( _
        ByVal hWnd As IntPtr, _
        ByVal msg As Integer, _
        ByVal wp As IntPtr, _
        ByVal lp As IntPtr) As IntPtr
    End Function

    ' Constants
    Const AnInch As Double = 14.4
    ''' <summary>
    ''' AnInch turns the 1/100-inch units of the print bounds into twips (1440 per inch / 100 =
    ''' 14.4).
    ''' </summary>
    Const WM_USER As Int32 = &H400
    Const EM_FORMATRANGE As Int32 = WM_USER + 57


#End Region
#End Region

    ' Last character printed, kept between pages
    Private _charPrint As Integer = 0
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " RichTextBox - Insere intelligente "
    Public Sub Inserer_Texte(ByVal p_Texte As String)
        ''Insere un texte intelligent 
        Dim newDeb As String

        ' Text gets a trailing space unless it ends with CRLF, so consecutive insertions stay
        ' separated, e.g. "abc" is inserted as "abc ".
        If (p_Texte.EndsWith(vbCrLf)) Then
            newDeb = p_Texte
        Else
            newDeb = p_Texte + " "
        End If

        MyBase.SelectionLength = 0

        MyBase.SelectedText = newDeb ' ajouter un " " pour arriver apres

        ' The control leaves the caret just after the inserted text, however it stores line breaks.
        MyBase.SelectionLength = 0
        MyBase.ScrollToCaret()
        MyBase.Focus()
    End Sub

    Private Sub VSRichTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        ' Verifier si le type d elements Drag en arrive est autorise
        If e.Data.GetDataPresent(DataFormats.Text) OrElse e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else ' sinon refuser le drop
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub VSRichTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        ' Verifier si le type d elements Drag en arrive est autorise
        If e.Data.GetDataPresent(DataFormats.Text) Then
            ' When both formats are present, plain text wins over a file drop.
            Inserer_Texte(e.Data.GetData(DataFormats.Text))
        ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Recuperer un tableau de liaisons dans le presse-papier
            Dim files() As String
            files = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' Inserer le texte a la position du curseur

            For Each file As String In files
                ' Each dropped path goes on its own line, and its CRLF suppresses the extra space.
                Inserer_Texte(file + vbCrLf)
            Next

        End If
        ' Definir l icone du curseur comme etant une icone 'non possible'
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub Link_Clicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles _
    MyBase.LinkClicked
        ' Open the text in e.LinkText, since this 
        ' is the clicked link
        Try
            Dim target As Uri = Nothing
            ' Only absolute http, https, ftp and mailto links are opened. Anything else is
            ' ignored, and launch failures are swallowed.
            If Uri.TryCreate(e.LinkText, UriKind.Absolute, target) AndAlso _
                (target.Scheme = Uri.UriSchemeHttp OrElse _
                 target.Scheme = Uri.UriSchemeHttps OrElse _
                 target.Scheme = Uri.UriSchemeFtp OrElse _
                 target.Scheme = Uri.UriSchemeMailto) Then
                System.Diagnostics.Process.Start(target.AbsoluteUri)
            End If
        Catch
            ' Do nothing, discard crash
        End Try
    End Sub
#End Region

#Region " RichTextBox - Print "
    ''' <summary>
    ''' Call this from each PrintPage event. _charPrint carries the next start character from page
    ''' to page, and it is reset to 0 after the last page so the next print job starts from the top.
    ''' </summary>
    Public Sub Print(ByVal e As PrintPageEventArgs)
        ' Calculate the number of character printes
        _charPrint = f_Print_Page(_charPrint, -1, e)

        ' Check for the end to print
        If (_charPrint < MyBase.TextLength) Then
            e.HasMorePages = True
        Else
            _charPrint = 0
        End If
    End Sub
    Private Function f_Print_Page(ByVal charFrom As Integer, ByVal charTo As Integer, ByVal e As PrintPageEventArgs) As Integer
        ' Calculate the end of the printing
        If Not (MyBase.TextLength = 0) Then
            If (charTo > -1) Then
                If (charTo > MyBase.TextLength) Then
                    charTo = MyBase.TextLength
                End If
                ' A start past the end prints nothing and returns the end, so page printing stops.
                If (charFrom > charTo) Then
                    Return charTo
                End If
            End If

            Dim cr As CHARRANGE
            cr.cpMin = CInt(charFrom)
            ' A cpMax of -1 formats up to the end of the text.
            cr.cpMax = CInt(charTo)

            Dim fr As FORMATRANGE
            Dim hdc As IntPtr, stripeSup As IntPtr

            ' Define margins 
            Dim margin As RECT, pagesize As RECT
            ' Example: a top margin of 100 (one inch) becomes 1440 twips.
            margin.Top = CInt(e.MarginBounds.Top * AnInch)
            margin.Bottom = CInt(e.MarginBounds.Bottom * AnInch)
            margin.Left = CInt(e.MarginBounds.Left * AnInch)
            margin.Right = CInt(e.MarginBounds.Right * AnInch)
            pagesize.Top = CInt(e.PageBounds.Top * AnInch)
            pagesize.Bottom = CInt(e.PageBounds.Bottom * AnInch)
            pagesize.Left = CInt(e.PageBounds.Left * AnInch)
            pagesize.Right = CInt(e.PageBounds.Right * AnInch)

            ' Set the range
            hdc = e.Graphics.GetHdc()
            fr.chrg = cr
            fr.hdc = hdc
            ' The same DC is used as the target, so line breaks are measured for the printer
            ' rather than the screen.
            fr.hdcTarget = hdc
            fr.rc = margin
            fr.rcPage = pagesize

            Dim HDCWP As IntPtr = IntPtr.Zero
            Dim IP As IntPtr = IntPtr.Zero

            ' A non-zero wParam makes EM_FORMATRANGE draw the text; zero would only measure it.
            IP = New IntPtr(1)

            ' Printing with the EM_FORMATRANGE Message
            stripeSup = IntPtr.Zero
            stripeSup = Marshal.AllocCoTaskMem(Marshal.SizeOf(fr))
            Marshal.StructureToPtr(fr, stripeSup, False)
            ' The result is the index of the first character that did not fit on this page, and it
            ' becomes the next page's charFrom.
            HDCWP = SendMessage(MyBase.Handle, EM_FORMATRANGE, IP, stripeSup)
            Marshal.FreeCoTaskMem(stripeSup)
            SendMessage(MyBase.Handle, EM_FORMATRANGE, IntPtr.Zero, IntPtr.Zero)

            ' The HDC is released only after the message returns, because the control draws into
            ' it synchronously.
            e.Graphics.ReleaseHdc(hdc)

            ' Without user32 (Mono), the message prints nothing and answers 0: GDI+ draws the page.
            If HDCWP = IntPtr.Zero Then Return f_Print_Page_Texte(charFrom, charTo, e)

            Return HDCWP.ToInt32()
        End If
    End Function

    ''' <summary>
    ''' Draws the plain text from charFrom in the margins, in the control's font, as much of it as
    ''' fits on the page, and returns the index of the first character left for the next page.
    ''' </summary>
    Private Function f_Print_Page_Texte(ByVal charFrom As Integer, ByVal charTo As Integer, ByVal e As PrintPageEventArgs) As Integer
        Dim texte As String = MyBase.Text.Substring(charFrom, If(charTo > -1, charTo, MyBase.TextLength) - charFrom)
        Dim nbCar, nbLignes As Integer

        e.Graphics.MeasureString(texte, MyBase.Font, e.MarginBounds.Size, StringFormat.GenericTypographic, nbCar, nbLignes)
        e.Graphics.DrawString(texte.Substring(0, nbCar), MyBase.Font, Brushes.Black, e.MarginBounds, StringFormat.GenericTypographic)
        Return charFrom + nbCar
    End Function
#End Region

    ''' <summary>
    ''' The menu is rebuilt on every opening, so labels, the read-only state and the enabled states
    ''' reflect the current selection.
    ''' </summary>
    Private Sub crms_Cube_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms_Edit.Opening

#Region " Contextmenustrip - Options++ "

        With Me.cms_Edit.Items
            Dim item As ToolStripItem

            ' Clear the list
            .Clear()

            ' With the available options
            If (Not MyBase.ReadOnly) Then
                ' An empty Shared label falls back to the French default.
                item = .Add(IIf(_Msg_Cut.Length > 0, _Msg_Cut, "Couper"), Nothing, AddressOf cms_Cut)
                item.Enabled = (MyBase.SelectedText.Length > 0)
            End If

            item = .Add(IIf(_Msg_Copy.Length > 0, _Msg_Copy, "Copier"), Nothing, AddressOf cms_Copy)
            item.Enabled = (MyBase.SelectedText.Length > 0)
            If (Not MyBase.ReadOnly) Then
                ' Paste stays enabled, and cms_Paste checks for clipboard text when it is clicked.
                item = .Add(IIf(_Msg_Paste.Length > 0, _Msg_Paste, "Coller"), Nothing, AddressOf cms_Paste)
                item = .Add(IIf(_Msg_Delete.Length > 0, _Msg_Delete, "Supprimer"), Nothing, AddressOf cms_Delete)
                item.Enabled = (MyBase.SelectedText.Length > 0)
            End If
            .Add("-")

            item = .Add(IIf(_Msg_SelectAll.Length > 0, _Msg_SelectAll, "Tout Selectionner"), Nothing, AddressOf cms_SelectAll)
            item.Enabled = (MyBase.Text.Length > 0)

        End With

#End Region
        e.Cancel = (cms_Edit.Items.Count = 0)

    End Sub
    Private Sub cms_Bold()
        Dim new_Font As New System.Drawing.Font("Arial", 12, FontStyle.Bold)
        If Me.SelectionLength > 0 Then
            MyBase.SelectionFont = new_Font
        End If
    End Sub

    ''' <summary>
    ''' Cut is copy followed by delete, and with no selection neither step does anything.
    ''' </summary>
    Private Sub cms_Cut()
        Me.cms_Copy()
        Me.cms_Delete()
    End Sub
    Private Sub cms_Copy()
        If Me.SelectionLength > 0 Then
            Clipboard.SetText(Me.SelectedText)
        End If
    End Sub
    Private Sub cms_Paste()
        Dim data As IDataObject = Clipboard.GetDataObject()
        ' Collage de texte
        If data.GetDataPresent(DataFormats.Text) Then
            Me.Paste()
        End If
    End Sub
    Private Sub cms_Delete()
        If Me.SelectionLength > 0 Then
            Me.SelectedText = ""
        End If
    End Sub
    Private Sub cms_SelectAll()
        Me.SelectAll()
    End Sub

End Class
