Public Class Form1

    Dim time1 As TimeSpan

    Dim time2 As TimeSpan
    Dim timdeco As TimeSpan
    Dim nbdemande As Long
    Dim typedeco As Boolean

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LBL_Username.Text = Environ("UserName") 'Cette variable prend la valeur Nom d'utilisateur du PC.
        ' Every later read and update uses row 0 of this grid, so the seat taken and freed is
        ' whichever row comes first here.
        DATA1.DataSource = LoginTableAdapter1.GETDATAtrielicence()
        Try
            Timer1.Interval = 1000
            'La 1ère ligne de la Table Licence indique si les postes sont actuellement à 1 ou 0
            If (DATA1.Item(4, 0).Value = False) Then 'DATA1.Item(4, 0) permet de récupérer la valeur de la 5ème colonne du champ de la table excel dans DATA1.
                'Le statut est 0 (false), il y a une place de libre. 
                TXT_NomUser.Text = DATA1.Item(2, 0).Value 'On passe le nom d'utilisateur choisi
                TXT_Mdp.Text = DATA1.Item(3, 0).Value
                'On met à jour le statut dans la base de données excel
                LoginTableAdapter1.UPDATEStatut(True, DATA1.Item(0, 0).Value, DATA1.Item(0, 0).Value)
                'Je créer une nouvelle ligne dans connexions
                ConnexionsTableAdapter1.InsertConnexion(Today.ToShortDateString, Now.ToShortTimeString, LBL_Username.Text, "Connexion", DATA1.Item(0, 0).Value, DATA1.Item(1, 0).Value)
                Timer1.Start()
                BT_Termine.Text = "Masquer"
                BT_Termine.Visible = True
            Else
                ' No free seat: Panel1 fills the form and no timer starts, so nothing is logged.
                Panel1.Show()

            End If
        Catch ex As Exception
            ' If a step fails after UPDATEStatut, the seat stays marked as taken and no timer
            ' runs.
            MsgBox(ex.ToString)

        End Try

    End Sub


    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick

        time1 += TimeSpan.FromSeconds(1) 'temps depuis lequel l'utilisateur est connecté,on l'affiche dans le label LBL_TpsSession
        ' time2 stands still while the prompt is open (Timer2 running), so no second prompt opens over it.
        If Not Timer2.Enabled Then time2 += TimeSpan.FromSeconds(1)
        LBL_TpsSession.Text = time1.ToString
        LBL_Time2.Text = time2.ToString
        ' 0.25 min is 15 s. With one-second ticks, the prompt appears on the 16th tick.
        If time2 > TimeSpan.FromMinutes(0.25) Then
            relance()

        End If


    End Sub

    Sub relance()
        Timer2.Interval = 1000 'Le tic se produit toutes les secondes.
        Try
            TopMost = True

            ' Resetting before the box opens restarts the 15 s count, and each prompt gets its own 25 s.
            time2 = TimeSpan.Zero
            timdeco = TimeSpan.Zero
            Timer2.Start()
            ' Timer2 keeps ticking while this modal box is open, because the box runs its own
            ' message loop. That is what lets Timer2_Tick end the session when no one answers.
            ' Yes keeps the session; No ends it.
            Dim reponse As MsgBoxResult = MsgBox("Toujours connecté ? ", MsgBoxStyle.YesNo, "Vérification connexion")

            Timer2.Stop()
            If reponse = MsgBoxResult.No Then
                BT_Termine.Text = "Terminer"
                BT_Termine.PerformClick()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub BT_Termine_Click(sender As System.Object, e As System.EventArgs) Handles BT_Termine.Click

        ' The button text is the state. The first click, under "Masquer", only minimises and
        ' switches the text to "Terminer". Only "Terminer" frees the seat, so both captions must
        ' stay exactly as they are.
        If (BT_Termine.Text = "Terminer") Then
            typedeco = False
            'On va mettre à jour la base de donnée excel en y sortant l'utilisateur mais on va mettre le nom de la variable en dur pour que ça fonctionne.
            LoginTableAdapter1.UPDATEStatut(False, DATA1.Item(0, 0).Value, DATA1.Item(0, 0).Value) 'Retourne bien le nombre de lignes affectées.
            'On met à jour la table excel Connexion avec le choix de l'utilisateur.
            ConnexionsTableAdapter1.InsertConnexion(Today.ToShortDateString, Now.ToShortTimeString, LBL_Username.Text, "Normale", DATA1.Item(0, 0).Value, DATA1.Item(1, 0).Value)
            ' typedeco False records a session ended by the user.
            SessionsTableAdapter1.InsertSession(Today.ToShortDateString, Now.ToShortTimeString, time1.ToString, LBL_Username.Text, DATA1.Item(0, 0).Value, typedeco)
            Me.Close()

        Else
            Me.WindowState = FormWindowState.Minimized
            BT_Masque.Visible = True
            BT_Termine.Text = "Terminer"
        End If

    End Sub


    Private Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal _
    hWndNewParent As IntPtr) As Integer

    Private Sub MySubSetParent()

        Dim value As Object
        If value Is Nothing Then
            SetParent(Me.Handle, IntPtr.Zero)
        Else
            SetParent(Me.Handle, value.Handle)
        End If
    End Sub


    Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal _
    nCmdShow As Integer) As Integer

    Private Const SW_SHOWNOACTIVATE As Integer = 4

    Private Sub MySubShowWindow()

        ShowWindow(Me.Handle, SW_SHOWNOACTIVATE)
    End Sub


    Private Declare Function DestroyWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    Private Sub MySubDestroyWindow()

        DestroyWindow(Me.Handle)
    End Sub
    'import de popup
    'The control that is the parent of the window
    Private cControlParent As Control


    'Whether the window is open
    Private blnOpened As Boolean

    Private cColor1 As Color = Color.Transparent
    Private cColor2 As Color = Color.Red

    Public ReadOnly Property Opened() As Boolean
        Get
            Opened = blnOpened
        End Get
    End Property

    ''' <summary>
    ''' Destroys the popup window
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClosePopup()

        DestroyWindow(Me.Handle)
        blnOpened = False
    End Sub


    ''' <summary>
    ''' Opens the window and sets its parent as the parent control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenPopup()

        ' A null parent makes the window top-level. SW_SHOWNOACTIVATE shows it without taking
        ' focus.
        SetParent(Me.Handle, IntPtr.Zero)
        ShowWindow(Me.Handle, SW_SHOWNOACTIVATE)
        blnOpened = True
    End Sub


    ''' <summary>
    ''' Draws the popup
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowPopup(ByVal IControlParent As Control)
        cControlParent = IControlParent
        SetLocation()
        Me.Size = New Size(150, 30)
        ' Clips 3 px from each side: 150 x 30 leaves a 144 x 24 visible area starting at (3, 3).
        Me.Region = New Region(New Rectangle(3, 3, Me.Size.Width - 6, Me.Size.Height - 6))
        Me.Text = "Youpi quel beau popup !"
        OpenPopup()
    End Sub

    Public Sub HidePopup()
        ClosePopup()
    End Sub
    ''' <summary>
    ''' Sets the location of the window
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetLocation()

        Dim rControl As Rectangle
        Dim rPopup As Point

        rControl = cControlParent.RectangleToScreen(cControlParent.ClientRectangle)
        ' Places the popup 10 px right of and below the parent control's bottom-right corner, in
        ' screen coordinates.
        rPopup = New Point(rControl.X + rControl.Width + 10, rControl.Y + rControl.Height + 10)
        Me.Location = rPopup
    End Sub


    Private Sub Timer2_Tick(sender As Object, e As System.EventArgs) Handles Timer2.Tick
        timdeco += TimeSpan.FromSeconds(1)
        ' timdeco only grows while a prompt is open; relance resets it for each prompt. typedeco
        ' True records the session as ended by timeout.
        If timdeco > TimeSpan.FromSeconds(25) Then
            typedeco = True
            LoginTableAdapter1.UPDATEStatut(False, DATA1.Item(0, 0).Value, DATA1.Item(0, 0).Value)
            ConnexionsTableAdapter1.InsertConnexion(Today.ToShortDateString, Now.ToShortTimeString, LBL_Username.Text, "Normale", DATA1.Item(0, 0).Value, DATA1.Item(1, 0).Value)
            SessionsTableAdapter1.InsertSession(Today.ToShortDateString, Now.ToShortTimeString, time1.ToString, LBL_Username.Text, DATA1.Item(0, 0).Value, typedeco)
            End
        End If


    End Sub

    Private Sub BT_Masque_Click(sender As System.Object, e As System.EventArgs) Handles BT_Masque.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub Label3_Click(sender As System.Object, e As System.EventArgs) Handles Label3.Click

    End Sub

    Private Sub BT_Fermturepaslicence_Click(sender As Object, e As EventArgs) Handles BT_Fermturepaslicence.Click
        Me.Close()
    End Sub
End Class
