' Lets the user choose which zones, surveys and geotechnical parameters of the current project are
' printed. The tree is built from the project and shows one level per kind: zones, then surveys,
' then parameters. Each node's tag holds the model object, and FindNode maps an object back to its
' node by ID. Checking a node spreads to its children, and OK copies the checked states back into
' the model's Stampa flags. Cancel closes without writing anything.
Imports Geostru.Translation

Public Class DialogSelezionaStampa

    Private Sub C1ButtonOk_Click(sender As Object, e As EventArgs) Handles C1ButtonOk.Click

        For i As Integer = 0 To Progetto.Zone.Count - 1

            ' Walks the model rather than the tree, so every zone, survey and parameter looks up
            ' its own node.
            Progetto.Zone(i).Stampa = FindNode(Progetto.Zone(i)).Checked

            For j As Integer = 0 To Progetto.Zone(i).Sondaggi.Count - 1

                Progetto.Zone(i).Sondaggi(j).Stampa = FindNode(Progetto.Zone(i).Sondaggi(j)).Checked

                ' Only the parameters of the first stratum are read, so a survey needs at least
                ' one stratum.
                Dim ultimoparametro As Integer = Progetto.Zone(i).Sondaggi(j).Stratigrafia(0).Parametri.Count - 1

                Dim y As Integer = 0

                ' The single minimal-print checkbox is copied to every survey.
                Progetto.Zone(i).Sondaggi(j).StampaMinimale = CheckBoxMinimale.Checked

                While y <= ultimoparametro

                    ' Unselected parameters are skipped and keep their previous Stampa value.
                    If Progetto.Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(y).Selected Then

                        Progetto.Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(y).Stampa = FindNode(Progetto.Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(y)).Checked

                    End If

                    y += 1

                End While

            Next

        Next

        Me.DialogResult = DialogResult.OK

        Me.Close()

    End Sub
    ''' <summary>
    ''' Searches root nodes for zones, their children for surveys and grandchildren for parameters,
    ''' matching on ID. Returns the first match or Nothing.
    ''' </summary>
    Private Function FindNode(ByVal obj As Object) As TreeNode

        For Each node As TreeNode In TreeView1.Nodes

            ' The runtime type must match exactly, so a subclass instance matches no node.
            If obj.GetType Is GetType(ClassZona) Then

                If CType(node.Tag, ClassZona).ID = CType(obj, ClassZona).ID Then

                    Return node

                End If

            End If

            For Each node1 As TreeNode In node.Nodes

                If obj.GetType Is GetType(ClassSondaggio) Then

                    If CType(node1.Tag, ClassSondaggio).Id = CType(obj, ClassSondaggio).Id Then

                        Return node1

                    End If

                End If

                For Each node2 As TreeNode In node1.Nodes

                    If obj.GetType Is GetType(ClassParametroGeotecnico) Then

                        If CType(node2.Tag, ClassParametroGeotecnico).ID = CType(obj, ClassParametroGeotecnico).ID Then

                            Return node2

                        End If

                    End If

                Next

            Next

        Next

        Return Nothing

    End Function

    Private Sub C1ButtonAnnulla_Click(sender As Object, e As EventArgs) Handles C1ButtonAnnulla.Click

        Me.DialogResult = DialogResult.Cancel

        Me.Close()

    End Sub

    Public Sub New()

        ' La chiamata è richiesta da Progettista Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Try
            Progetto.ImpostaStampaToTreeview(TreeView1)

            ' The checkbox shows the first survey's flag only when a zone with at least one survey
            ' exists.
            If Progetto.Zone.Count > 0 Then
                If Progetto.Zone(0).Sondaggi.Count > 0 Then
                    CheckBoxMinimale.Checked = Progetto.Zone(0).Sondaggi(0).StampaMinimale
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


    Private Sub DialogSelezionaStampa_Load(sender As Object, e As EventArgs) Handles Me.Load

        ClassTranslate.Translate.translateForm(Me)

    End Sub

    ''' <summary>
    ''' Setting Checked on a child raises this event again for that child, so a change on a zone
    ''' also reaches the parameter level.
    ''' </summary>
    Private Sub TreeView1_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCheck

        If e.Node.Tag.GetType Is GetType(ClassZona) Then

            If e.Node.Checked = False Then

                For Each node1 As TreeNode In e.Node.Nodes

                    node1.Checked = False

                    For Each node2 As TreeNode In node1.Nodes

                        node2.Checked = False

                    Next

                Next

            Else

                For Each node1 As TreeNode In e.Node.Nodes

                    ' Rechecking restores the stored flags. For example, a survey saved with
                    ' Stampa True comes back checked after its zone is unchecked and then checked
                    ' again.
                    node1.Checked = CType(FindNode(node1.Tag).Tag, ClassSondaggio).Stampa

                    For Each node2 As TreeNode In node1.Nodes

                        node2.Checked = CType(FindNode(node2.Tag).Tag, ClassParametroGeotecnico).Stampa

                    Next

                Next

            End If

        ElseIf e.Node.Tag.GetType Is GetType(ClassSondaggio) Then

            If e.Node.Checked = False Then

                For Each node1 As TreeNode In e.Node.Nodes

                    node1.Checked = False

                Next

            Else

                For Each node1 As TreeNode In e.Node.Nodes

                    node1.Checked = CType(FindNode(node1.Tag).Tag, ClassParametroGeotecnico).Stampa

                Next

            End If

        ElseIf e.Node.Tag.GetType Is GetType(ClassParametroGeotecnico) Then

        End If

    End Sub

End Class
