Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Represente ma version d'un treeview comprenant
''' des fonds d'elements selectionnés et des evenements
''' de modification
''' </summary>
Friend Class MultiSelectTreeView
    Inherits TreeView

    ''' <summary>
    ''' e tells the subscriber what caused the change: Mouse, Keyboard, Code or Full.
    ''' </summary>
    Friend Delegate Sub SelectionChangedHandler(ByVal sender As Object, ByVal e As AddInSupport.SelectionChangeKind)

    ' --------------------------------------------------------------------------
    '                            ZONE D'INITIALISATION
    ' --------------------------------------------------------------------------
    Private Hote As AddInHost

    ''' <summary>
    ''' initialise les variables d'objet interne
    ''' </summary>
    Friend Sub SetOwner(ByVal host As AddInHost)
        Hote = host
    End Sub

    ''' <summary>
    ''' retourne les elements selectionnés
    ''' </summary>
    Friend Property SelectionList() As List(Of TreeNode)
        Get
            ' Returns the internal list itself. Changing it does not recolor any node.
            Return _noeudSelection
        End Get
        Set(ByVal v As List(Of TreeNode))

            ' The shift-range anchor and the end node are reset on every assignment.
            Me.SetNoeudDebut(Nothing)
            Me.SetNoeudFin(Nothing)
            If v Is Nothing Then

                ' Liste vide, désactiver la sélection
                Me.SelectedNodes_Desactiver()

            Else

                ' Desactiver les anciens élements
                Me.SelectedNodes_Supprimer()
                ' The passed list is stored, not copied, so later changes by the caller alter
                ' the selection.
                _noeudSelection = v

                ' Activer les nouveaux éléments
                If _noeudSelection.Count > 0 Then
                    Me.SelectedNodes_Activer()
                    ' The first and last entries become the range anchor and the end node.
                    Me.SetNoeudDebut(_noeudSelection(0))
                    Me.SetNoeudFin(_noeudSelection(_noeudSelection.Count - 1))
                End If

            End If

            ' Evenement d'actualisation de la liste
            Dim e As AddInSupport.SelectionChangeKind = AddInSupport.SelectionChangeKind.Code
            ' Raised on every assignment, even when nothing changed.
            If Hote.RefreshMode = AddInSupport.RefreshMode.Full Then
                e = AddInSupport.SelectionChangeKind.Full
            End If
            RaiseEvent SelectionChanged(Me, e)
        End Set
    End Property
    Private _noeudSelection As New List(Of TreeNode)
    Private NoeudDebutSelection As TreeNode ' Premier noeud de la selection
    Private LastSelectedNode As TreeNode    ' Dernier noeud selectionné
    Friend Event SelectionChanged As SelectionChangedHandler

    ''' <summary>
    ''' "Bypass" l'evenement de selection du Treeview par 
    ''' la souris ou par code (sauf via une invocation)
    ''' </summary>
    Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
        ' Cancels every native selection, so the selection exists only as _noeudSelection and
        ' node colors. The base call comes after, so BeforeSelect subscribers see Cancel
        ' already True.
        e.Cancel = True
        MyBase.OnBeforeSelect(e)
    End Sub

    ''' <summary>
    ''' méthode interne de gestion de la séléction
    ''' </summary>
    Private Sub _Choisir(ByVal nodeselect As TreeNode, ByVal button As MouseButtons, ByVal changeKind As AddInSupport.SelectionChangeKind)

        Dim ctrlPressed As Boolean = False, shiftpresse As Boolean = False

        If Not nodeselect Is Nothing Then

            ' Exact comparisons: Ctrl+Shift counts as neither modifier and falls through to
            ' single selection.
            If ModifierKeys = Keys.Control Then ctrlPressed = True
            If ModifierKeys = Keys.Shift Then shiftpresse = True

            Select Case button

                Case MouseButtons.Left

                    If ctrlPressed Then ' Selection jointe
                        Me.SelectedNodes_AjouterRetirer(nodeselect)

                    ElseIf shiftpresse Then ' Tous selectionné
                        ' The anchor does not move, so repeated Shift+clicks all extend from
                        ' the same node. With no anchor, nothing is selected but the event is
                        ' still raised.
                        Me.SelectedNodes_AjouterTout(Me.NoeudDebutSelection, nodeselect)

                    Else ' Juste ceci sélectionné

                        Me.SelectedNodes_AjouterUnique(nodeselect)
                    End If

                    ' Raise the event
                    RaiseEvent SelectionChanged(Me, changeKind)

                Case MouseButtons.Right

                    ' Right-clicking a node that is already selected keeps the multiple
                    ' selection.
                    If Not Me._noeudSelection.Contains(nodeselect) Then

                        ' Juste ceci sélectionné
                        Me.SelectedNodes_AjouterUnique(nodeselect)

                        ' Raise the event
                        RaiseEvent SelectionChanged(Me, changeKind)
                    End If

            End Select
        End If

    End Sub

    ''' <summary>
    ''' "Bypass" le click souris normal, en appelant directement
    ''' l'évènement personnalisé
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Try

            ' Only clicks outside any node reach MyBase.OnMouseDown, so MouseDown is not
            ' raised for clicks on nodes.
            Dim n As TreeNode = TreeViewHelper.GetNodeAtPoint(Me, e.X, e.Y)
            If n Is Nothing Then
                MyBase.OnMouseDown(e)
                Exit Sub
            End If

            Me._Choisir(n, e.Button, AddInSupport.SelectionChangeKind.Mouse)

        Catch ex As Exception
            Hote.ShowException(ex, "")
        End Try

    End Sub

#Region "TreeNode Select"

    ''' <summary>
    ''' ajoute ou retire l'item passé en paramètre de la sélection
    ''' </summary>
    Private Sub SelectedNodes_AjouterRetirer(ByVal nodeselect As TreeNode)
        ' Removing moves the end to the last remaining entry. Adding sets the anchor only when
        ' the list was empty.
        If Me._noeudSelection.Contains(nodeselect) Then
            ' Supprimer le node de la list
            Me._noeudSelection.Remove(nodeselect)
            Me.SelectedNodes_Supprimer(nodeselect)
            If Me._noeudSelection.Count = 0 Then
                Me.SetNoeudFin(Nothing)
            Else
                Me.SetNoeudFin(Me._noeudSelection.Item(Me._noeudSelection.Count - 1))
            End If
        Else
            ' Ajouter le node à la liste
            Me.SelectedNodes_Ajouter(nodeselect)
            If Me._noeudSelection.Count = 1 Then
                Me.SetNoeudDebut(nodeselect)
            End If
            Me.SetNoeudFin(nodeselect)
        End If
    End Sub

    ''' <summary>
    ''' retourne le chemin complet d'un noeud (index de chaque niveau)
    ''' </summary>
    Private Function _strNomComplet(ByVal p As TreeNode) As String
        If Not p Is Nothing Then
            ' Zero-padded so that string order matches tree order: root 2, child 13 gives
            ' "00002.00013". A parent's path is a prefix of its children's, so it sorts first.
            ' This holds only for indices up to 99999.
            _strNomComplet = p.Index.ToString("00000")
        End If
        If Not p.Parent Is Nothing Then
            _strNomComplet = Me._strNomComplet(p.Parent) & "." & _strNomComplet
        End If
    End Function

    ''' <summary>
    ''' sélectionne tous les items contenus entre ces deux items
    ''' </summary>
    Private Sub SelectedNodes_AjouterTout(ByVal nodedebut As TreeNode, ByVal nodefin As TreeNode)

        ' Vérifier que le nodebegin / nodeend existe bien
        If Not nodedebut Is Nothing AndAlso Not nodefin Is Nothing Then
            Me.SelectedNodes_Desactiver()

            Dim d1, d2 As String
            Dim b1 As Boolean
            d1 = Me._strNomComplet(nodedebut)
            d2 = Me._strNomComplet(nodefin)

            ' The walk always runs from the node that comes first in the tree.
            If d1 < d2 Then
                b1 = Me._SelectedNodes_BalayeDiscendant(nodedebut, nodefin)
            Else
                b1 = Me._SelectedNodes_BalayeDiscendant(nodefin, nodedebut)
            End If

            ' The clicked node becomes the end node only when the walk reached it.
            If b1 Then Me.SetNoeudFin(nodefin)

        End If

    End Sub

    ''' <summary>
    ''' sélectionne les items du premier noeud jusqu'au dernier
    ''' </summary>
    Private Function _SelectedNodes_BalayeDiscendant(ByVal nodedebut As TreeNode, ByVal nodefin As TreeNode) As Boolean

        ' Visits nodes in pre-order from nodedebut until nodefin, selecting each one,
        ' including nodes inside collapsed branches. Nodes selected before a failed walk stay
        ' selected.
        _SelectedNodes_BalayeDiscendant = False
        If nodedebut Is Nothing Then Exit Function

        ' Sélectionner le noeud
        Me.SelectedNodes_Ajouter(nodedebut)

        If Not nodefin Is Nothing Then
            _SelectedNodes_BalayeDiscendant = _SelectedNodes_Chercher(nodedebut, nodefin)
            If Not _SelectedNodes_BalayeDiscendant Then
                _SelectedNodes_BalayeDiscendant = _SelectedNodes_BalayeSuivant(nodedebut, nodefin)
            End If
            If Not _SelectedNodes_BalayeDiscendant Then
                _SelectedNodes_BalayeDiscendant = _SelectedNodes_RemonterParents(nodedebut, nodefin)
            End If
        End If

    End Function

    ''' <summary>
    ''' effectue le balayage discendant (cherche à tous les niveaux)
    ''' </summary>
    Private Function _SelectedNodes_Chercher(ByVal nodedebut As TreeNode, ByVal nodefin As TreeNode) As Boolean

        _SelectedNodes_Chercher = False

        Me.SelectedNodes_Ajouter(nodedebut)

        ' The same node at both ends stops at once with True.
        If nodedebut Is nodefin Then

            ' Arret Balayage Discendant
            _SelectedNodes_Chercher = True

        Else

            ' Depth-first: a child's whole subtree is searched before its next sibling.
            For Each n1 As TreeNode In nodedebut.Nodes

                _SelectedNodes_Chercher = Me._SelectedNodes_Chercher(n1, nodefin)
                If _SelectedNodes_Chercher Then
                    Exit For
                End If

            Next

        End If

    End Function

    ''' <summary>
    ''' effectue le balayage des noeuds dans les noeud du même niveau
    ''' </summary>
    Private Function _SelectedNodes_BalayeSuivant(ByVal nodedebut As TreeNode, ByVal nodefin As TreeNode) As Boolean

        _SelectedNodes_BalayeSuivant = False
        Dim n1 As TreeNode = nodedebut
        While True

            ' nodedebut itself is not searched again, only the siblings after it.
            n1 = n1.NextNode
            If n1 Is Nothing Then Exit While

            _SelectedNodes_BalayeSuivant = Me._SelectedNodes_Chercher(n1, nodefin)
            If _SelectedNodes_BalayeSuivant Then
                Exit While
            End If

        End While

    End Function

    ''' <summary>
    ''' effectue le balayage des noeuds en remontant vers les parents
    ''' </summary>
    Private Function _SelectedNodes_RemonterParents(ByVal nodedebut As TreeNode, ByVal nodefin As TreeNode) As Boolean

        _SelectedNodes_RemonterParents = False
        Dim n1 As TreeNode = nodedebut
        While True
            ' Ancestors precede nodedebut in tree order, so they are not selected. Only their
            ' later siblings are searched.
            n1 = n1.Parent
            If n1 Is Nothing Then Exit While

            _SelectedNodes_RemonterParents = _SelectedNodes_BalayeSuivant(n1, nodefin)
            If _SelectedNodes_RemonterParents Then
                Exit While
            End If

        End While

    End Function

    ''' <summary>
    ''' sélectionne un noeud
    ''' </summary>
    Private Sub SelectedNodes_Ajouter(ByVal p As TreeNode)
        ' Prevents duplicates, so repeated walks over the same node add it once.
        If Not Me._noeudSelection.Contains(p) Then
            Me._noeudSelection.Add(p)
            Me.SelectedNodes_Activer(p)
        End If
    End Sub

    ''' <summary>
    ''' remplace la sélection par l'item sur lequel on clique
    ''' </summary>
    Private Sub SelectedNodes_AjouterUnique(ByVal nodeselect As TreeNode)
        Me.SelectedNodes_Desactiver()
        Me.SelectedNodes_Ajouter(nodeselect)
        Me.SetNoeudDebut(nodeselect)
        Me.SetNoeudFin(nodeselect)
    End Sub

    ''' <summary>
    ''' désactive toutes les sélecctions
    ''' </summary>
    Private Sub SelectedNodes_Desactiver()
        ' Colors are restored before the list is emptied. SelectedNodes_Supprimer alone keeps
        ' the list.
        If Me._noeudSelection.Count > 0 Then
            Me.SelectedNodes_Supprimer()
            Me._noeudSelection.Clear()
        End If
    End Sub

    ''' <summary>
    ''' supprime l'affichage de toutes les sélections
    ''' </summary>
    Private Sub SelectedNodes_Supprimer()
        For Each i As TreeNode In Me._noeudSelection
            Me.SelectedNodes_Supprimer(i)
        Next
    End Sub

    ''' <summary>
    ''' active toutes les sélections
    ''' </summary>
    Private Sub SelectedNodes_Activer()
        For Each p As TreeNode In Me._noeudSelection
            Me.SelectedNodes_Activer(p)
        Next
    End Sub

    ''' <summary>
    ''' active la sélection d'un noeud
    ''' </summary>
    Private Sub SelectedNodes_Activer(ByVal noeud As TreeNode)
        If Not noeud Is Nothing Then
            ' Changer la couleur
            noeud.BackColor = SystemColors.Highlight
            noeud.ForeColor = SystemColors.HighlightText
        End If
    End Sub

    ''' <summary>
    ''' supprime la sélection d'un noeud
    ''' </summary>
    Private Sub SelectedNodes_Supprimer(ByVal noeud As TreeNode)
        If Not noeud Is Nothing Then
            ' Changer la couleur
            noeud.BackColor = BackColor
            noeud.ForeColor = ForeColor
        End If
    End Sub

    ''' <summary>
    ''' "collapse" tous les nodes sélectionnés
    ''' </summary>
    Friend Sub CollapseSelectedNodes()
        Try
            Dim n1 As TreeNode
            Cursor.Current = Cursors.WaitCursor
            Me.BeginUpdate()
            For Each n1 In Me.SelectionList
                n1.Collapse()
            Next
        Catch ex As Exception
            Hote.ShowException(ex, "")
        Finally
            Me.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' développe récursivement tous les noeuds sélectionnés
    ''' en masquant les actualisations
    ''' </summary>
    Friend Sub ExpandAllSelectedNodes()
        Try
            ' Expands every selected node's whole subtree. With no Catch, an error propagates
            ' after EndUpdate.
            Me.BeginUpdate()
            For Each n1 As TreeNode In Me.SelectionList
                TreeViewHelper.ExpandNodeRecursive(Hote, n1, Definitions.InsertScope.All, -1)
            Next
        Finally
            Me.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' "Expand" tous les noeuds sélectionnés
    ''' </summary>
    Friend Sub ExpandSelectedNodes()
        Try
            Cursor.Current = Cursors.WaitCursor
            Me.BeginUpdate()
            For Each n1 As TreeNode In Me.SelectionList
                n1.Expand()
            Next
        Catch ex As Exception
            Hote.ShowException(ex, "")
        Finally
            Me.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' affecte le premier noeud de la sélection
    ''' </summary>
    Private Sub SetNoeudDebut(ByVal p As TreeNode)
        Me.NoeudDebutSelection = p
    End Sub

    ''' <summary>
    ''' affecte le nouveau noeud de fin de sélection
    ''' </summary>
    Private Sub SetNoeudFin(ByVal p As TreeNode)
        ' Affecte le nouveau noeud
        Me.LastSelectedNode = p

        ' Si le noeud n'est pas nothing. Le rendre visible
        If Not Me.LastSelectedNode Is Nothing Then
            ' May expand parent nodes and scroll so that the end node shows.
            Me.LastSelectedNode.EnsureVisible()
        End If
    End Sub

#End Region

#Region "TreeNode-Control"

    ''' <summary>
    ''' effectue une action sur la touche pressée
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Moves from the end node. Sent as a left click, so Shift extends the range from the
        ' anchor and Ctrl toggles the node.
        MyBase.OnKeyDown(e)
        Dim nodenext As TreeNode = Nothing
        If Not Me.LastSelectedNode Is Nothing Then
            Select Case e.KeyCode

                Case Keys.Up
                    nodenext = Me._GetNodePrev(Me.LastSelectedNode)

                Case Keys.Down
                    nodenext = Me._GetNodeNext(Me.LastSelectedNode)

            End Select
            If Not nodenext Is Nothing Then
                Me._Choisir(nodenext, MouseButtons.Left, AddInSupport.SelectionChangeKind.Keyboard)
            End If
        End If
    End Sub

    ''' <summary>
    ''' retourne le noeud precedent
    ''' </summary>
    Private Function _GetNodePrev(ByVal noeud As TreeNode) As TreeNode
        Dim nodenext As TreeNode = Nothing
        If Not noeud Is Nothing Then
            ' The previous node in tree order is the previous sibling's deepest last
            ' descendant, even inside collapsed branches. Without a previous sibling, it is
            ' the parent.
            nodenext = noeud.PrevNode
            If Not nodenext Is Nothing Then
                ' Verifie si un arbre existe en dessous, dans ce cas, choisir le dernier
                While Not nodenext.LastNode Is Nothing

                    nodenext = nodenext.LastNode
                End While
            Else
                ' Choisir le parent
                nodenext = noeud.Parent
            End If
        End If
        Return nodenext
    End Function

    ''' <summary>
    ''' retourne l'element d'après
    ''' </summary>
    Private Function _GetNodeNext(ByVal noeud As TreeNode) As TreeNode
        Dim nodeexp As TreeNode, nodenext As TreeNode = Nothing
        If Not noeud Is Nothing Then
            ' The order tried is first child, then next sibling, then the next sibling of the
            ' nearest ancestor that has one. At the very end, Nothing is returned and the
            ' selection stays.
            nodenext = noeud.FirstNode

            ' Si pas d'enfant, prendre le noeud suivant
            If nodenext Is Nothing Then
                nodenext = noeud.NextNode
            End If

            ' Verifie si elle est en fin de liste
            If nodenext Is Nothing Then

                ' Remonter les parents jusqu'à trouver un noeud suivant
                nodeexp = noeud.Parent
                While Not nodeexp Is Nothing
                    nodenext = nodeexp.NextNode
                    If Not nodenext Is Nothing Then
                        Exit While
                    End If
                    nodeexp = nodeexp.Parent
                End While
            End If
        End If
        Return nodenext
    End Function


#End Region

End Class
