Imports System.Threading
Imports System.Timers

Public Class claProgression : Implements IDisposable
    Private frmP As CalreVo.Kernel.frmProgression
    Private mstrTitre As String = ""
    Private mstrEtatText As String = ""
    Private mblnAfficherBoutonAnnuler As Boolean = False
    Private m_EventWaitHandle(0) As EventWaitHandle
    Private mtmrTimer As Timers.Timer
    Private mintProgressValeur1 As Int32
    Private mstrProgressTexte1 As String
    Private mintProgressValeur2 As Int32
    Private mstrProgressTexte2 As String
    Private mintProgressValeurLast1 As Int32
    Private mstrProgressTexteLast1 As String
    Private mintProgressValeurLast2 As Int32
    Private mstrProgressTexteLast2 As String
    Private mfrmPrincipal As Form = Nothing
    ' Flag: Has Dispose already been called? 
    Dim disposed As Boolean
    ''' <summary>Titre de la fenêtre</summary>
    Public Property Titre() As String
        Get
            Return mstrTitre
        End Get
        Set(ByVal Value As String)
            mstrTitre = Value
        End Set
    End Property
    ''' <summary>Texte affiché dans la partie Etat</summary>
    Public Property EtatText() As String
        Get
            Return mstrEtatText
        End Get
        Set(ByVal Value As String)
            mstrEtatText = Value
        End Set
    End Property
    ''' <summary>Affiche le bouton pour annuler l'opération</summary>
    Public Property AfficherBoutonAnnuler() As Boolean
        Get
            Return mblnAfficherBoutonAnnuler
        End Get
        Set(ByVal Value As Boolean)
            mblnAfficherBoutonAnnuler = Value
        End Set
    End Property
    ''' <summary>Indique si l'utilisateur a demandé à annuler l'opération</summary>
    Public ReadOnly Property ArretDemande() As Boolean
        Get
            If frmP Is Nothing = False Then
                Return frmP.ArretDemande
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>Permet de définir le parent pour pouvoir centrer la fenêtre de progression par rapport à sa position</summary>
    ''' <value>Form</value>
    ''' <returns>Retourne l'objet Form</returns>
    Public Property Formulaire_Principal() As Form
        Get
            Return mfrmPrincipal
        End Get
        Set(ByVal value As Form)
            mfrmPrincipal = value
        End Set
    End Property
    ''' <summary>Retourne la fenêtre de progression</summary>
    ''' <returns>Retourne l'objet frmProgression</returns>
    Public ReadOnly Property FormProgression() As System.Windows.Forms.Form
        Get
            Return frmP
        End Get
    End Property
    ''' <summary>Affiche la fenêtre de progression</summary>
    Public Sub Start()
        If frmP Is Nothing = True Then
            mintProgressValeur1 = -1
            mstrProgressTexte1 = ""
            mintProgressValeurLast1 = -1
            mstrProgressTexteLast1 = ""
            mintProgressValeur2 = -1
            mstrProgressTexte2 = ""
            mintProgressValeurLast2 = -1
            mstrProgressTexteLast2 = ""
            If Not mtmrTimer Is Nothing Then mtmrTimer.Stop()
            mtmrTimer = New Timers.Timer
            With mtmrTimer
                .Enabled = True
                .AutoReset = True
                .Interval = 250
                AddHandler .Elapsed, AddressOf mtmrTimer_Elapsed
                .Start()
            End With
            m_EventWaitHandle(0) = New EventWaitHandle(False, EventResetMode.AutoReset)
            Call New Thread(AddressOf Thread_Attente_Progression).Start()
            WaitHandle.WaitAny(m_EventWaitHandle)
        End If
    End Sub
    ''' <summary>Ferme la fenêtre de progression</summary>
    Public Sub [Stop]()
        If Not mtmrTimer Is Nothing Then
            mtmrTimer.Stop()
            mtmrTimer = Nothing
        End If

        If frmP Is Nothing = False Then
            Try
                frmP.Invoke(frmP.Delegate_Attente_Fermer)
            Catch
            End Try
        End If
    End Sub
    ''' <summary>Indique si la fenêtre de progression est visible</summary>
    Public ReadOnly Property Visible()
        Get
            If frmP Is Nothing = False Then
                Return frmP.Visible
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>Retourne la valeur courrante de la première barre de progression</summary>
    ''' <returns>Retourne un Integer</returns>
    Public ReadOnly Property Valeur_Courante1() As Integer
        Get
            Return mintProgressValeur1
        End Get
    End Property
    ''' <summary>Permet de modifier la progression de la première barre</summary>
    ''' <param name="p_intValeur">Nouvelle valeur de la barre de progression</param>
    ''' <param name="p_strTexte">Nouveau libelle de la barre de progression</param>
    Public Sub ModifierProgression1(ByVal p_intValeur As Int32, ByVal p_strTexte As String)
        mintProgressValeur1 = p_intValeur
        mstrProgressTexte1 = String.Copy(p_strTexte)
    End Sub
    ''' <summary>Permet de modifier la progression de la seconde barre</summary>
    ''' <param name="p_intValeur">Nouvelle valeur de la barre de progression</param>
    ''' <param name="p_strTexte">Nouveau libelle de la barre de progression</param>
    Public Sub ModifierProgression2(ByVal p_intValeur As Int32, ByVal p_strTexte As String)
        mintProgressValeur2 = p_intValeur
        mstrProgressTexte2 = String.Copy(p_strTexte)
    End Sub
    Private Sub mtmrTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmP Is Nothing = False Then
            If mintProgressValeur1 <> mintProgressValeurLast1 OrElse mstrProgressTexte1 <> mstrProgressTexteLast1 OrElse mintProgressValeur1 = 0 OrElse mintProgressValeur1 = 100 Then
                Try
                    frmP.Invoke(frmP.Delegate_Attente_Progression1, mintProgressValeur1, mstrProgressTexte1)
                Catch
                End Try
                mintProgressValeurLast1 = mintProgressValeur1
                mstrProgressTexteLast1 = mstrProgressTexte1
            End If
            If mintProgressValeur2 <> mintProgressValeurLast2 OrElse mstrProgressTexte2 <> mstrProgressTexteLast2 OrElse mintProgressValeur2 = 0 OrElse mintProgressValeur2 = 100 Then
                Try
                    frmP.Invoke(frmP.Delegate_Attente_Progression2, mintProgressValeur2, mstrProgressTexte2)
                Catch
                End Try
                mintProgressValeurLast2 = mintProgressValeur2
                mstrProgressTexteLast2 = mstrProgressTexte2
            End If
        End If
    End Sub
    Private Sub Thread_Attente_Progression()
        Dim ptInit As System.Drawing.Point
        frmP = New CalreVo.Kernel.frmProgression
        With frmP
            .EventHandle = m_EventWaitHandle
            .AfficherBoutonAnnuler = False
            .Titre = mstrTitre
            .EtatText = mstrEtatText
            .StartPosition = FormStartPosition.Manual
            If mfrmPrincipal Is Nothing = False Then
                Dim rcWorkingArea As System.Drawing.Rectangle
                rcWorkingArea = System.Windows.Forms.Screen.GetWorkingArea(New System.Drawing.Point(mfrmPrincipal.Location.X + 10, mfrmPrincipal.Location.Y + 10))
                ptInit.X = (rcWorkingArea.Left + (rcWorkingArea.Width - frmP.Width) / 2)
                ptInit.Y = (rcWorkingArea.Top + (rcWorkingArea.Height - frmP.Height) / 2)
                frmP.Location = ptInit
            End If
            .ShowDialog()
        End With
        frmP = Nothing
    End Sub
    ' Protected implementation of Dispose pattern. 
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then
            If mtmrTimer Is Nothing = False Then RemoveHandler mtmrTimer.Elapsed, AddressOf mtmrTimer_Elapsed
        End If
        disposed = True
    End Sub

    ' Public implementation of Dispose pattern callable by consumers. 
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
