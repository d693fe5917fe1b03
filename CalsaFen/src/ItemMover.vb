Imports System.Windows.Forms

''' <summary>
''' Logique des boutons haut/bas d'une ListView
''' </summary>
Friend Class ItemMover

    ''' <summary>
    ''' Sens du déplacement d'un item
    ''' </summary>
    Private Enum MoveDirection
        Haut = 1
        Bas = 2
    End Enum

    Friend Delegate Sub BeforeMoveHandler()
    Friend Delegate Sub AfterMoveHandler()
    ''' <summary>
    ''' A handler rejects the item by setting e to False. Callers start e at True, so with no
    ''' handler every item is accepted.
    ''' </summary>
    Friend Delegate Sub ItemFilterHandler(ByVal p As ListViewItem, ByRef e As Boolean)
    Friend Delegate Sub ItemRenumberedHandler(ByVal p As ListViewItem, ByVal v As Integer)

    Friend Event BeforeMove As BeforeMoveHandler
    Friend Event AfterMove As AfterMoveHandler
    Friend Event ItemRenumbered As ItemRenumberedHandler
    Friend Event ItemFilter As ItemFilterHandler

#Region "Zone d'initialisation"

    ' -------------------------------------------------------------------------
    '                            ZONE D'INITIALISATION
    ' -------------------------------------------------------------------------
    Private Hote As AddInHost

    ''' <summary>
    ''' initialise la logique des boutons de la liste
    ''' </summary>
    Friend Sub New(ByVal p1 As AddInHost)
        Hote = p1
    End Sub

#End Region

#Region "Declaration des variables nécessaires au bon fonctionnement"

    ' -------------------------------------------------------------------------
    ' DECLARATION DES VARIABLES
    ' -------------------------------------------------------------------------

    ' Variables liées au fonctionnement
    Private _bouttonHListeDesactive As Boolean              ' True lorsque l'on doit désactiver le bouton haut/bas
    Private ASBToujours As AddInSupport.ItemLevelMode       ' Mode de calcul du niveau des items

    ' Indique qu'on est en train de remonter / descendre nous-même un item
    Private bDeplacementEnCours As Boolean = False

#End Region

#Region "Déclaration des contrôles liés à ce bouton"


    ' -------------------------------------------------------------------------
    '          DECLARATION DES CONTROLES LIES A CE BOUTTON 
    '         (ENTREZ PAR INITIALIZE, RECUPERER PAR DETACH)
    ' -------------------------------------------------------------------------

    ' Liste liée au bouton actuel
    Private WithEvents Liste As ListView

    ' Tooltip utilisé par les boutons
    Private ToolTipper As ToolTip

    ' Bouttons liés à cette logique
    Private WithEvents ButtonNodeHaut As Button
    Private WithEvents ButtonNodeBas As Button

    ''' <summary>
    ''' Déclenche le filtre d'un item et retourne s'il est accepté
    ''' </summary>
    Private Function lp_TesterItem(ByVal e As ListViewItem) As Boolean
        ' Starts at True so that, with no ItemFilter subscriber, every item passes.
        Dim ok As Boolean = True
        RaiseEvent ItemFilter(e, ok)
        Return ok
    End Function

    ''' <summary>
    ''' Retourne si un seul item est sélectionné dans la liste
    ''' </summary>
    Private Function HautBasListe_isAbleToMove() As Boolean
        ' Moving needs exactly one selected item. With none or several selected, lp_Deplacer
        ' refuses.
        If Me.Liste.SelectedItems.Count = 1 Then
            HautBasListe_isAbleToMove = True
        Else
            HautBasListe_isAbleToMove = False
        End If
    End Function

    ''' <summary>
    ''' enregistre les propriétés du bouton dans cette classe
    ''' </summary>
    Friend Sub Initialize(ByVal l As ListView, ByVal t As ToolTip, ByVal bhaut As Button, ByVal bbas As Button, ByVal IL As ImageList, ByVal ASB As AddInSupport.ItemLevelMode)

        ' Réactive le bouton haut/bas (si jamais il a été désactivé avant)
        _bouttonHListeDesactive = False
        ASBToujours = ASB

        ' Initialise les boutons
        Liste = l
        ToolTipper = t
        ButtonNodeHaut = bhaut
        ButtonNodeBas = bbas
        ButtonNodeHaut.FlatStyle = FlatStyle.Standard
        ButtonNodeBas.FlatStyle = FlatStyle.Standard

        ButtonNodeHaut.ImageList = IL
        ButtonNodeBas.ImageList = IL
        lp_AfficherBouttonHB(ButtonNodeHaut, False)
        lp_AfficherBouttonHB(ButtonNodeBas, False)
        UpdateToolTips()

    End Sub

    ''' <summary>
    ''' désinitialise tous les délégués, et retourne les variables liées à ce bouton
    ''' </summary>
    Friend Sub Detach()
        ' Désinitialise les délégués
        Liste = Nothing
        ButtonNodeHaut = Nothing
        ButtonNodeBas = Nothing
        ToolTipper = Nothing
    End Sub

    ''' <summary>
    ''' met à jour les textes liés aux tooltips des boutons
    ''' </summary>
    Friend Sub UpdateToolTips()
        ToolTipper.SetToolTip(ButtonNodeHaut, Hote.GetString("TextMoveUp"))
        ToolTipper.SetToolTip(ButtonNodeBas, Hote.GetString("TextMoveDown"))
    End Sub

#End Region

#Region "Déplacement d'un noeud"

    ' -------------------------------------------------------------------------
    '                             DEPLACEMENT NOEUD
    ' -------------------------------------------------------------------------

    ''' <summary>
    ''' Retourne le nombre d'enfants directs et indirects d'un item dans une
    ''' listview
    ''' </summary>
    Private Function lp_NbrEnfantEtEnfantsDirectInd(ByVal e As ListViewItem) As Integer
        ' Counts the items that follow e with a strictly greater level, stopping at the first
        ' item of the same or lower level. For levels 0,1,2,1,0, the first item gives 3.
        ' Returns 0 when e is Nothing.
        Dim f, g As Integer
        Dim CL As ListView.ListViewItemCollection
        Dim e2 As ListViewItem

        lp_NbrEnfantEtEnfantsDirectInd = 0

        If Not e Is Nothing Then
            f = lp_GetNiveauItem(e)
            g = e.Index + 1
            CL = e.ListView.Items
            While g <= CL.Count - 1
                e2 = CL(g)
                If lp_GetNiveauItem(e2) <= f Then
                    Exit While
                End If
                lp_NbrEnfantEtEnfantsDirectInd = lp_NbrEnfantEtEnfantsDirectInd + 1
                g = g + 1
            End While

        End If
    End Function

    ''' <summary>
    ''' Retourne le niveau d'un item dans la liste
    ''' </summary>
    Private Function lp_GetNiveauItem(ByVal e As ListViewItem) As Integer
        ' Levels come from leading spaces only in Indentation mode. Any other mode uses
        ' ColumnSorting.GetIndentLevel.
        If ASBToujours = AddInSupport.ItemLevelMode.Indentation Then
            Return ListViewHelper.CountLeadingSpaces(e)
        Else
            Return ColumnSorting.GetIndentLevel(e)
        End If
    End Function

    ''' <summary>
    ''' Recherche le premier item au dessus ou au dessous qui a le même
    ''' niveau
    ''' </summary>
    ''' <returns>l'index de l'item lui-même si aucun déplacement n'est possible,
    ''' sinon l'index de destination</returns>
    Private Function lp_GetIndexNoeudValide(ByVal e As ListViewItem, ByVal SensBouton As MoveDirection) As Integer

        ' Deeper items are skipped, a same-level item becomes the target, and a lower-level
        ' item ends the search. An item therefore never leaves its parent's branch.
        Dim i, nv As Integer
        i = e.Index
        nv = lp_GetNiveauItem(e)
        Dim niTemp, nvTemp As Integer
        Dim et As ListViewItem

        niTemp = i
        While True
            Select Case SensBouton
                Case MoveDirection.Bas ' Si l'on veut descendre l'item
                    i = i + 1
                Case MoveDirection.Haut
                    i = i - 1
            End Select

            ' Reaching either end of the list leaves niTemp at the item's own index, meaning
            ' no move.
            If i < 0 Or i > Liste.Items.Count - 1 Then ' Si on est sur une bordure, sortir de la boucle
                Exit While
            End If

            et = Liste.Items(i)
            nvTemp = lp_GetNiveauItem(et)

            If nvTemp = nv Then
                niTemp = i
            ElseIf nvTemp > nv Then
                Continue While
            End If

            Exit While
        End While

        ' Going up, the target is the previous sibling's own row. Going down, the whole branch
        ' of the next sibling must be passed over.
        Select Case SensBouton
            Case MoveDirection.Bas ' Si l'on veut descendre l'item
                ' Si l'item trouvé a des enfants, descendre
                ' jusqu'à la fin de sa branche
                If niTemp <> e.Index Then
                    ' With levels A0, a1, B0, b1, b1, moving A down finds B at index 2 and
                    ' adds its 2 children, giving 4.
                    niTemp = niTemp + lp_NbrEnfantEtEnfantsDirectInd(Liste.Items(niTemp))
                End If
        End Select

        lp_GetIndexNoeudValide = niTemp

    End Function

    ''' <summary>
    ''' Déplace un item (plus ses enfants) dans la liste sélectionnée
    ''' </summary>
    Private Sub lp_Deplacer(ByVal SensBouton As MoveDirection)
        Dim ok As Boolean
        Try

            ' The Enabled checks below tie Ctrl+arrow to the state set by RefreshButtons, so
            ' the filter and the list bounds apply to the keyboard too.
            If _bouttonHListeDesactive Then

                ' Le boutton haut/bas est désactivé
                Return

            ElseIf Not HautBasListe_isAbleToMove() Then

                Return

            ElseIf SensBouton = MoveDirection.Haut AndAlso Not ButtonNodeHaut.Enabled Then

                Return

            ElseIf SensBouton = MoveDirection.Bas AndAlso Not ButtonNodeBas.Enabled Then

                Return

            Else

                ok = True

            End If

            If ok Then

                Dim e As ListViewItem
                Dim nv As Integer ' Nombre d'enfants de l'item
                Dim noeud_val As Integer

                Cursor.Current = Cursors.WaitCursor

                e = Liste.SelectedItems(0)
                noeud_val = lp_GetIndexNoeudValide(e, SensBouton)

                ' Déplacer seulement si le mouvement est possible
                If noeud_val <> e.Index Then

                    Try

                        ' Any failure after BeginUpdate still reaches EndUpdate, the flag
                        ' reset and RefreshButtons in the Finally block.
                        Liste.BeginUpdate()
                        RaiseEvent BeforeMove()

                        ' Counted before the move, while the children still follow e.
                        nv = lp_NbrEnfantEtEnfantsDirectInd(e)

                        ' Keeps SelectedIndexChanged from refreshing the buttons mid-move,
                        ' while items are being shifted. RefreshButtons runs once, in Finally.
                        Me.bDeplacementEnCours = True
                        ListViewHelper.MoveItems(Liste, e.Index, noeud_val, 1 + nv)

                        RaiseEvent AfterMove()

                    Finally
                        Me.bDeplacementEnCours = False
                        RefreshButtons()
                        Liste.EndUpdate()
                    End Try

                End If

                Cursor.Current = Cursors.Default

            End If

        Catch ex As Exception
            ' Failures are handed to Hote.a instead of reaching the click or key handler.
            Hote.ShowException(ex, "")
        End Try

    End Sub

#End Region

#Region "Interface utilisateur"

    ' -------------------------------------------------------------------------
    '                             INTERFACE UTILISATEUR
    ' -------------------------------------------------------------------------

    ''' <summary>
    ''' Retourne ou affecte si les boutons haut/bas sont désactivés
    ''' </summary>
    Friend Property IsSuspended() As Boolean
        Get
            Return _bouttonHListeDesactive
        End Get
        Set(ByVal Value As Boolean)
            ' Setting False does not re-enable the buttons. RefreshButtons must be called to
            ' restore them.
            Me._bouttonHListeDesactive = Value
            If _bouttonHListeDesactive Then
                lp_AfficherBouttonHB(ButtonNodeHaut, False)
                lp_AfficherBouttonHB(ButtonNodeBas, False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sert à gérer le bouton d'appel au déplacement vers le haut
    ''' </summary>
    Private Sub ButtonHaut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNodeHaut.Click
        lp_Deplacer(MoveDirection.Haut)
    End Sub

    ''' <summary>
    ''' Sert à gérer le bouton d'appel au déplacement vers le bas
    ''' </summary>
    Private Sub ButtonBas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNodeBas.Click
        lp_Deplacer(MoveDirection.Bas)
    End Sub

    ''' <summary>
    ''' Permet de gérer les raccourcis clavier Ctrl+Haut et Ctrl+Bas
    ''' dans la ListView
    ''' </summary>
    Private Sub ListeNoeud_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Liste.KeyDown
        Try

            ' e.Control is also True when Shift or Alt are held with Ctrl.
            If e.Control Then
                Select Case e.KeyCode
                    Case Keys.Down
                        ' Marked handled even when the move is refused, so the arrow is not
                        ' also treated as plain navigation.
                        e.Handled = True
                        lp_Deplacer(MoveDirection.Bas)
                    Case Keys.Up
                        e.Handled = True
                        lp_Deplacer(MoveDirection.Haut)
                End Select
            End If

        Catch ex As Exception
            Hote.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Permet de gérer l'affichage des bouttons haut et bas
    ''' pour permettre de déplacer les noeuds
    ''' </summary>
    Friend Sub RefreshButtons()

        ' After Detach, Liste is Nothing and this does nothing.
        If Not Me.Liste Is Nothing Then

            If Me.Liste.SelectedItems.Count = 0 Then
                lp_AfficherBouttonHB(ButtonNodeBas, False)
                lp_AfficherBouttonHB(ButtonNodeHaut, False)

            Else

                ' Only the first selected item decides the button state. lp_Deplacer still
                ' requires a single selection.
                Dim e As ListViewItem = Me.Liste.SelectedItems(0)
                If Not lp_TesterItem(e) Then
                    lp_AfficherBouttonHB(ButtonNodeBas, False)
                    lp_AfficherBouttonHB(ButtonNodeHaut, False)
                Else

                    ' Affiche bouton haut ?
                    If lp_GetIndexNoeudValide(e, MoveDirection.Haut) = e.Index Then
                        lp_AfficherBouttonHB(ButtonNodeHaut, False)
                    Else
                        lp_AfficherBouttonHB(ButtonNodeHaut, True)
                    End If

                    ' Affiche bouton bas ?
                    If lp_GetIndexNoeudValide(e, MoveDirection.Bas) = e.Index Then
                        lp_AfficherBouttonHB(ButtonNodeBas, False)
                    Else
                        lp_AfficherBouttonHB(ButtonNodeBas, True)
                    End If

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Actualise les boutons lors d'un changement de sélection
    ''' (sauf pendant un déplacement)
    ''' </summary>
    Private Sub Liste_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Liste.SelectedIndexChanged
        If Not Me.bDeplacementEnCours Then
            RefreshButtons()
        End If
    End Sub

    ''' <summary>
    ''' affiche / désactive un bouton Haut / Bas 
    ''' </summary>
    Private Sub lp_AfficherBouttonHB(ByVal Button As Button, ByVal Enable As Boolean)
        ' While suspended, a button is always shown disabled, whatever the caller asked.
        If Me._bouttonHListeDesactive Then
            Enable = False
        End If
        Hote.ThemeManager.SetControlEnabled(Button, Enable)
        ' Any button other than ButtonNodeHaut is treated as the down button.
        If Button Is Me.ButtonNodeHaut Then
            ' Image list layout: 0 and 1 are the up and down images used when disabled or when
            ' f() is False. 2 and 3 are used only for enabled buttons when f() is True.
            If Hote.ThemeManager.IsDarkTheme Then
                If Enable Then
                    Button.ImageIndex = 2
                Else
                    Button.ImageIndex = 0
                End If
            Else
                Button.ImageIndex = 0
            End If
        Else
            If Hote.ThemeManager.IsDarkTheme Then
                If Enable Then
                    Button.ImageIndex = 3
                Else
                    Button.ImageIndex = 1
                End If
            Else
                Button.ImageIndex = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Numérote les items de la liste selon leur niveau (1, 1.1, 1.2 ...)
    ''' </summary>
    ''' <param name="index">index de la colonne à numéroter</param>
    ''' <param name="largeur_niveau">nombre d'espaces correspondant à un niveau</param>
    ''' <param name="premier_numero">premier numéro de chaque niveau</param>
    Friend Sub RenumberItems(ByVal lst As ListView, ByVal index As Integer, ByVal largeur_niveau As Integer, ByVal premier_numero As Integer)

        Try
            ' Stocke le numéro de noeud pour chaque niveau
            Dim tnbr_noeud(100) As Integer

            Dim nbr, nbr_max_temp, i As Integer
            Dim nbr_noeud As String
            Dim temp, temp2 As String
            Dim j1 As ListViewItem
            Dim niv_item As Integer

            ' Starts at -1 so top-level items get a single number with no prefix.
            Dim niv_actuel As Integer = -1
            Dim niv_precedent As Integer = 0
            Dim nbr_noeud_precedent As Integer = premier_numero - 1

            If lst.Items.Count > 0 Then
                For Each j1 In lst.Items

                    ' Calcul du niveau actuel de l'item
                    niv_item = ListViewHelper.CountLeadingSpaces(j1) \ largeur_niveau

                    If niv_item = niv_precedent Then

                        ' Dans le même noeud qu'avant
                        nbr_noeud_precedent = nbr_noeud_precedent + 1

                    ElseIf niv_item > niv_precedent Then

                        ' Nouveau sous-niveau
                        niv_actuel = niv_actuel + 1
                        ' Saves the parent's number before counting children from
                        ' premier_numero.
                        tnbr_noeud(niv_actuel) = nbr_noeud_precedent
                        nbr_noeud_precedent = premier_numero

                    Else

                        ' On revient à un noeud supérieur déjà défini
                        nbr_max_temp = niv_precedent - niv_item
                        ' Pops one saved number per level climbed. The parent's number is
                        ' restored and then incremented.
                        For i = 1 To nbr_max_temp
                            nbr_noeud_precedent = tnbr_noeud(niv_actuel)
                            niv_actuel = niv_actuel - 1
                        Next i
                        nbr_noeud_precedent = nbr_noeud_precedent + 1

                    End If

                    ' Raised for every item, rejected ones included. v is the item's own
                    ' number at its level, not the full label.
                    RaiseEvent ItemRenumbered(j1, nbr_noeud_precedent)

                    ' Modifier le marquage
                    nbr_noeud = ""
                    ' With premier_numero 1 and levels 0,1,1,0, the labels are "1", "1,1",
                    ' "1,2", "2", with commas between levels.
                    For nbr = 0 To niv_actuel
                        If nbr_noeud <> "" Then nbr_noeud = nbr_noeud & ","
                        nbr_noeud = nbr_noeud & tnbr_noeud(nbr).ToString
                    Next nbr
                    If nbr_noeud <> "" Then nbr_noeud = nbr_noeud & ","
                    nbr_noeud = nbr_noeud & nbr_noeud_precedent.ToString

                    ' Modifie le marquage si l'item est accepté
                    If lp_TesterItem(j1) Then

                        temp2 = j1.SubItems(index).Text
                        ' Only the first word of the cell is replaced. The text after the
                        ' first space is kept.
                        temp = StringHelpers.TextAfterFirst(temp2, " ", Definitions.NotFoundBehavior.Standard, System.StringComparison.InvariantCulture)
                        ' When nothing follows, the cell holds only the number.
                        If temp = "" Then
                            temp = nbr_noeud
                        Else
                            temp = nbr_noeud & " " & temp
                        End If

                        j1.SubItems(index).Text = temp

                    End If

                    niv_precedent = niv_item

                Next

            End If

        Catch ex As Exception
            Hote.ShowException(ex, "")
        End Try

    End Sub

#End Region

End Class
