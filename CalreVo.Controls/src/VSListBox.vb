Imports System.ComponentModel
Imports System.Collections

''' <summary>
''' Etend la classe System.Windows.Forms.Listbox.
''' * Pour chaque item possible, on peut associer une clé via la méthode AddKey.
''' </summary>
Partial Public Class VSListBox
    Inherits System.Windows.Forms.ListBox

#Region " Constructeurs "


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private _ColKey As New Hashtable

    Public Sub ClearKey()
        Me.Items.Clear()
        If _ColKey IsNot Nothing Then _ColKey.Clear()
    End Sub

    ''' <summary>
    ''' The item is always added to the list. The key is stored only if neither the item nor the key
    ''' is already in the map, so a duplicate stays without a key. Returns the new index.
    ''' </summary>
    Public Function AddKey(ByVal Item As Object, ByVal Key As Object) As Object
        If _ColKey Is Nothing Then _ColKey = New Hashtable
        Dim retValue As Integer = MyBase.Items.Add(Item)
        If Not _ColKey.ContainsKey(Item) And Not _ColKey.ContainsValue(Key) Then _ColKey.Add(Item, Key)

        Return retValue
    End Function


    ''' <summary>
    ''' Lit la clé associée à l'item sélectionné (à condition que la clé ait été ajoutée via AddKey).
    ''' Si aucun item n'est sélectionné, ou que la clé n'a pas été ajoutée via AddKey, renvoie "-1".
    ''' Affecte la sélection du contrôle en fonction de la clé associée à l'item sélectionné.
    ''' </summary>
    <DefaultValue("-1")> _
    Public Property SelectedKey() As String
        Get
            Dim strNumSelected As String = "-1"

            If _ColKey IsNot Nothing Then
                Try
                    ' With no selection the lookup gets a null key and throws; the Catch turns
                    ' that into "-1".
                    If _ColKey.ContainsKey(Me.SelectedItem) Then strNumSelected = CStr(_ColKey.Item(Me.SelectedItem))
                Catch
                    strNumSelected = "-1"
                End Try
            End If
            Return strNumSelected
        End Get
        Set(ByVal Value As String)
            If _ColKey IsNot Nothing Then
                Dim EnumKeys As IDictionaryEnumerator
                EnumKeys = _ColKey.GetEnumerator
                While EnumKeys.MoveNext
                    ' Late-bound comparison of each stored key with the string. If nothing
                    ' matches, the selection is left unchanged.
                    If EnumKeys.Value = Value Then
                        MyBase.SelectedItem = EnumKeys.Key
                        Exit While
                    End If
                End While
            End If
        End Set
    End Property


End Class
