Option Explicit On

Imports System.Globalization
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
''' <summary>
''' Shared Windows Forms helpers for screens, drag-and-drop, lists and trees. Every method swallows
''' its exceptions and returns a neutral value (Point.Empty, SortOrder.None, Nothing or False)
''' instead of throwing.
''' </summary>
Public NotInheritable Class lib_Forms

#Region "Forms - Different"

    ''' <summary>
    ''' Clamps a form to the primary screen's working area. For example, with a working area 1920
    ''' wide, an 800-wide form at X 1500 gives 2300 &gt; 1920, so X becomes 1120. Each check tests
    ''' the original location, so when a form is larger than the area the right and bottom rules win
    ''' over the left and top rules.
    ''' </summary>
    Public Shared Function FormToScreen(ByVal ivLocation As Point, ByVal ivSize As Size) As Point

        Try
            Dim rvLocation As New Point(ivLocation.X, ivLocation.Y)
            Dim rvScreen As Screen = Screen.PrimaryScreen
            If ivLocation.X < rvScreen.WorkingArea.X Then rvLocation.X = rvScreen.WorkingArea.X
            If ivLocation.Y < rvScreen.WorkingArea.Y Then rvLocation.Y = rvScreen.WorkingArea.Y
            If ivLocation.X + ivSize.Width > rvScreen.WorkingArea.Width Then rvLocation.X = rvScreen.WorkingArea.Width - ivSize.Width
            If ivLocation.Y + ivSize.Height > rvScreen.WorkingArea.Height Then rvLocation.Y = rvScreen.WorkingArea.Height - ivSize.Height
            Return rvLocation

        Catch ex As Exception
        End Try

        '... Em caso de erro
        Return Point.Empty

    End Function

#End Region

#Region "Forms - DragAndDrop"

    ''' <summary>
    ''' Scrolls the list while something is dragged near its top or bottom edge. In Details view the
    ''' header is estimated at 1.5 times the font height. With a 16 px font the header is 24, so the
    ''' top zone is Y &lt;= 8 + 24 = 32.
    ''' </summary>
    Public Shared Sub DragDrop_DragOver(ByVal ivListView As ListView, ByVal ivE As System.Windows.Forms.DragEventArgs)

        Try
            Dim rvPoint As New Point(ivE.X, ivE.Y)
            rvPoint = ivListView.PointToClient(rvPoint)

            'Está com o mouse sobre o header?
            Dim rvHeader As Integer = 0
            If ivListView.View = View.Details Then
                rvHeader = CInt(ivListView.Font.Height * 1.5)
            End If

            ' The zones are half a font height deep, measured from the client area after
            ' converting from screen coordinates.
            If rvPoint.Y <= (ivListView.Font.Height / 2) + rvHeader Then
                'Está com o mouse no topo do ListView
                DragDrop_ScrollControl(ivListView, 0)
            ElseIf rvPoint.Y >= ivListView.ClientSize.Height - (ivListView.Font.Height / 2) Then
                'Está com o mouse no fim do ListView
                DragDrop_ScrollControl(ivListView, 1)
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Arrastar e soltar um item
    ''' </summary>
    ''' <param name="ivListView">Objeto da listview</param>
    ''' <param name="ivE">Evento disparado pelo ListView (System.Windows.Forms.DragEventArgs)</param>
    Public Shared Sub DragDrop_DragDrop(ByVal ivListView As ListView, ByVal ivE As System.Windows.Forms.DragEventArgs)

        ' The clone is inserted before the original is removed, so the target index is taken while
        ' the dragged item is still in the list.
        Try
            '... Pega a informação sobre o item arrastado para uma variável

            'Dados para colocar o item colocado no local correto
            Dim rvPoint As Point = ivListView.PointToClient(New Point(ivE.X, ivE.Y))
            ' GetItemAt returns Nothing when the drop is below the last item. Reading its Index
            ' then throws and is swallowed, so nothing moves.
            Dim rvItemAtual As ListViewItem = ivListView.GetItemAt(rvPoint.X, rvPoint.Y)

            'Objeto do item arrastado
            Dim rvObject As ListViewItem = CType(ivE.Data.GetData("System.Windows.Forms.ListViewItem"), ListViewItem)

            '... Verifica se os items sobrepõem
            If ivListView.Items.IndexOf(rvItemAtual) = ivListView.Items.IndexOf(rvObject) Then
                ' Dropping an item onto itself leaves the list unchanged.
                Return
            End If

            '... Cria um novo item na posição indicada
            Dim rvItem As ListViewItem = ivListView.Items.Insert(rvItemAtual.Index, CType(rvObject.Clone, ListViewItem))

            '... Insere um item clonado na posição indicada com as propriedades do item clonado
            If rvItem IsNot Nothing Then
                'Remove o item original
                rvObject.Remove()
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Arrastar e soltar um nó
    ''' </summary>
    ''' <param name="ivTreeView">Treeview</param>
    ''' <param name="ivE">Evento TreeView_DragDrop</param>
    Public Shared Sub DragDrop_DragDrop(ByVal ivTreeView As TreeView, ByVal ivE As System.Windows.Forms.DragEventArgs)

        ' The dragged node is copied as the last child of the node under the pointer, and then the
        ' original is removed. A drop on the node itself or on one of its descendants changes
        ' nothing.
        Try
            '... Pega a informação sobre o item arrastado para uma variável

            'Dados para colocar o item colocado no local correto
            Dim rvPoint As Point = ivTreeView.PointToClient(New Point(ivE.X, ivE.Y))
            ' A drop on empty space gives Nothing here. The Add below then throws before the
            ' original is removed, so the tree is left unchanged.
            Dim rvNodeAtual As TreeNode = ivTreeView.GetNodeAt(rvPoint)

            'Objeto do item arrastado
            Dim rvObjectClone As TreeNode = CType(ivE.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            Dim rvParent As TreeNode = rvNodeAtual
            Do Until rvParent Is Nothing
                If rvParent Is rvObjectClone Then Exit Sub
                rvParent = rvParent.Parent
            Loop

            '... Cria uma cópia do item arrastado
            Dim rvNode As TreeNode = CType(rvObjectClone.Clone, TreeNode)
            rvNodeAtual.Nodes.Add(rvNode)

            '... Insere um item clonado na posição indicada com as propriedades do item clonado
            If rvNode IsNot Nothing Then
                'Remove o item original
                rvObjectClone.Remove()
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Faz o scroll do controle enquanto é arrastado e solto um item
    ''' </summary>
    ''' <param name="iovControl">Referência do controle a se usar o scroll</param>
    ''' <param name="iovDirection">Sentido do scroll</param>
    Public Shared Sub DragDrop_ScrollControl(ByRef iovControl As Control, ByRef iovDirection As Integer)

        Try

            ' &H115 is WM_VSCROLL. A direction of 0 scrolls one line up and 1 scrolls one line
            ' down.
            Call SendMessage(iovControl.Handle.ToInt32, &H115, iovDirection, vbNull)

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Forms - ListView"

    ''' <summary>
    ''' The sort state is kept in the header text: a leading "&gt; " marks ascending and "&lt; "
    ''' marks descending. The caller must keep iovSortingColumn between calls. Clicking the same
    ''' column again reverses the order, and a different column starts ascending.
    ''' </summary>
    Public Shared Function ListView_ColumnClick(ByRef iovListView As ListView, ByVal ivColumn As Integer, ByRef iovSortingColumn As System.Windows.Forms.ColumnHeader) As SortOrder

        Try
            ' Pega o cabeçalho da coluna que foi clicado
            Dim rvClickColumn As ColumnHeader = iovListView.Columns(ivColumn)

            ' Determina o método de ordenação
            Dim rvNewSortOrder As SortOrder
            ' The first sort on this list is ascending.
            If iovSortingColumn Is Nothing Then
                'Se não houve coluna ordenada ordena ascendente
                rvNewSortOrder = SortOrder.Ascending
            Else
                'Se o cabeçalho clicado e o cabeçalho já ordenado for o mesmo
                If rvClickColumn.Equals(iovSortingColumn) Then
                    'Se o cabeçalho já ordenado tiver a ordenação ascendente, muda para descendente e vice-versa
                    If iovSortingColumn.Text.StartsWith("> ") Then
                        ' The column is currently ascending, so this click switches it to
                        ' descending.
                        rvNewSortOrder = SortOrder.Descending
                    Else
                        rvNewSortOrder = SortOrder.Ascending
                    End If
                Else
                    'Se o cabeçalho clicado e o cabeçalho já ordenado não forem o mesmo, muda o cabeçalho ordenado e ordena ascendente
                    rvNewSortOrder = SortOrder.Ascending
                End If

                'Remove todos os sinais gráficos de ordenação
                iovSortingColumn.Text = iovSortingColumn.Text.Substring(2)
            End If

            'Coloca um ícone para indicar a ordenação e seu sentido
            iovSortingColumn = rvClickColumn
            ' Substring(2) above depends on this two-character prefix having been added on the
            ' previous call.
            If rvNewSortOrder = SortOrder.Ascending Then
                iovSortingColumn.Text = "> " + iovSortingColumn.Text
            Else
                iovSortingColumn.Text = "< " + iovSortingColumn.Text
            End If

            ' Cria uma nova ordenação utilizando o ListViewItemComparer
            iovListView.ListViewItemSorter = New obj_ListViewComparer(ivColumn, rvNewSortOrder)

            ' Ordena
            iovListView.Sort()

            'Retorna a ordenação indicada
            Return rvNewSortOrder

        Catch ex As Exception
        End Try

        ' Returned only when something above threw.
        Return SortOrder.None

    End Function
    ''' <summary>
    ''' Exclui um item do listview com controle de visualização do próximo ou anterior
    ''' </summary>
    ''' <param name="iovListView">Objeto do ListView</param>
    Public Shared Sub ListView_ItemDelete(ByRef iovListView As ListView)

        Try
            'Valida se há dados a serem excluídos
            If iovListView.SelectedItems.Count <= 0 Then Exit Sub
            ' The index is captured before removal. The item that moves into that slot (the next
            ' one) is selected, or the previous one when the last item was removed. Example: with
            ' 5 items, removing index 4 leaves 4 items; 4 > 3, so index 3 is selected.
            Dim rvPosicao As Integer = iovListView.SelectedItems(0).Index

            'Exclui o item
            iovListView.SelectedItems(0).Remove()

            'Valida se há dados para mostrar
            If iovListView.Items.Count = 0 Then
                Exit Sub
            End If

            'Define o novo index a ser utilizado
            If rvPosicao > iovListView.Items.Count - 1 Then rvPosicao = rvPosicao - 1

            'Seleciona o item
            iovListView.Items(rvPosicao).Selected = True

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Move o item selecionado para cima no ListView
    ''' </summary>
    ''' <param name="ioListView">Objeto do listview</param>
    Public Shared Sub ListView_ItemMoveUp(ByRef ioListView As ListView)

        Try

            'Valida se há um item selecionado
            If ioListView.SelectedItems.Count <= 0 Then Exit Sub

            'Valida se o Item selecionado não é o primeiro item
            If ioListView.SelectedItems(0).Index = 0 Then Exit Sub

            ' Only the first selected item moves. The same ListViewItem object is removed and
            ' reinserted, so its subitems and tag go with it.
            Dim rvPosicao As Integer = ioListView.SelectedItems(0).Index
            Dim rvItem As ListViewItem = ioListView.SelectedItems(0)

            'Remove item selecionado
            ioListView.SelectedItems(0).Remove()

            ' An item at index 2 is reinserted at index 1. Index 0 was excluded above.
            ioListView.Items.Insert(rvPosicao - 1, rvItem)

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Move o item selecionado para baixo no ListView
    ''' </summary>
    ''' <param name="iovListView">Objeto do listview</param>
    Public Shared Sub ListView_ItemMoveDown(ByRef iovListView As ListView)

        Try

            'Valida se há um item selecionado
            If iovListView.SelectedItems.Count <= 0 Then Exit Sub

            'Valida se o Item selecionado não é o último item
            If iovListView.SelectedItems(0).Index = iovListView.Items.Count - 1 Then Exit Sub

            ' The last-item check guarantees that rvPosicao + 1 is at most the item count after
            ' removal, so the Insert index is always valid.
            Dim rvPosicao As Integer = iovListView.SelectedItems(0).Index
            Dim rvItem As ListViewItem = iovListView.SelectedItems(0)

            'Remove item selecionado
            iovListView.SelectedItems(0).Remove()

            iovListView.Items.Insert(rvPosicao + 1, rvItem)

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Forms - Class"

    ''' <summary>
    ''' Mostra o arquivo .chm da ajuda online, indicando pelo parâmetro ivUrl a página a ser ativado
    ''' </summary>
    ''' <param name="ivParent">Parent do demonstrativo da ajuda online</param>
    ''' <param name="ivFile">Caminho/Nome do arquivo da ajuda online</param>
    ''' <param name="ivUrl">Url da página a ser aberta</param>
    Public Shared Sub HelpMe(ByVal ivParent As Control, ByVal ivFile As String, ByVal ivUrl As String)
        Try
            ' With HelpNavigator.Topic, ivUrl names a topic inside the help file given by ivFile.
            Help.ShowHelp(ivParent, ivFile, HelpNavigator.Topic, ivUrl)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o item inserido ainda não existe na árvore
    ''' </summary>
    ''' <param name="ivObject">Objeto Treeview control.Node</param>
    ''' <param name="ivItem">Item a checar se já existe</param>
    ''' <returns>Verdadeiro ou Falso</returns>
    Public Shared Function TreeView_IsNewItem(ByRef ivObject As TreeNode, ByVal ivItem As String) As Boolean

        ' Searches every descendant of ivObject, but not ivObject itself, for a whole-text,
        ' case-insensitive match. An error also returns False, so a failure reads as "already
        ' exists".
        Try
            'Find in the next dimension first
            For rvIndex As Integer = 0 To ivObject.Nodes.Count - 1

                'Find in the next level
                If ivObject.Nodes(rvIndex).Nodes.Count > 0 Then
                    ' Any match in a deeper level ends the search at once.
                    If Not TreeView_IsNewItem(ivObject.Nodes(rvIndex), ivItem) Then
                        Return False
                    End If
                End If

                'Find in the actual level
                If ivObject.Nodes(rvIndex).Text.ToUpper = ivItem.ToUpper Then
                    Return False
                End If

            Next

            'Don´t found it
            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function
    ''' <summary>
    ''' Procura por um nome dentro de um TreeView
    ''' </summary>
    ''' <param name="ivTreeNodeCol">Coleção de itens dentro do TreeView</param>
    ''' <param name="ivTextCriteria">TextNodeを探すための文字列</param>
    ''' <param name="ivLookSubNodes">正真なら、SubNodeでの検索も行う</param>
    ''' <returns>名前条件とマッチする最初TextNode</returns>
    Public Shared Function TreeView_FindNode(ByVal ivTreeNodeCol As TreeNodeCollection, ByRef ivTextCriteria As String, ByVal ivLookSubNodes As Boolean) As TreeNode
        ' Returns the first node whose Text or Name contains ivTextCriteria, ignoring case. With
        ' ivLookSubNodes set, children are searched before their parent's own text, so a matching
        ' child is returned ahead of a matching parent. An empty criterion matches the first node,
        ' because IndexOf("") returns 0.
        Try
            '検索を行う
            For rvCnt As Integer = 0 To ivTreeNodeCol.Count - 1

                'If we start with subdimensions
                If ivLookSubNodes AndAlso ivTreeNodeCol(rvCnt).Nodes.Count > 0 Then
                    'We have subnodes
                    For rvChildCnt As Integer = 0 To ivTreeNodeCol(rvCnt).Nodes.Count - 1
                        Dim rvSubNode As TreeNode = TreeView_FindNode(ivTreeNodeCol(rvCnt).Nodes, ivTextCriteria, ivLookSubNodes)
                        If rvSubNode IsNot Nothing Then Return rvSubNode
                    Next
                End If

                'Se的部分が指定する文字列にマッチ
                If ivTreeNodeCol(rvCnt).Text.ToUpper.IndexOf(ivTextCriteria.ToUpper) > -1 Then
                    Return ivTreeNodeCol(rvCnt)
                End If

                'Se名称的部分が指定する文字列にマッチ
                If ivTreeNodeCol(rvCnt).Name.ToUpper.IndexOf(ivTextCriteria.ToUpper) > -1 Then
                    Return ivTreeNodeCol(rvCnt)
                End If
            Next

            'Don't achou nada
            Return Nothing

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#Region "Forms - Api Declaration"

    ''' <summary>
    ''' ANSI SendMessage, used only to send scroll messages to a control.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer

#End Region

    ''' <summary>
    ''' Compares ListView items on one column for ListView.Sort. An item without that subitem
    ''' compares as an empty string.
    ''' </summary>
    Private NotInheritable Class obj_ListViewComparer
        Implements IComparer

        Private _ColumnNumber As Integer
        Private _SortOrder As SortOrder

        Private Const mcConstCultureInfo As String = "en-US"

        Public Sub New(ByVal ivColumnNumber As Integer,
                       ByVal ivSortOrder As SortOrder)

            _ColumnNumber = ivColumnNumber
            _SortOrder = ivSortOrder

        End Sub

        Public Function Compare(ByVal ivX As Object, ByVal ivY As Object) As Integer Implements IComparer.Compare

            ' Switches the calling thread's culture to en-US until this comparison ends. Number
            ' and date detection and string comparison therefore follow en-US rules, whatever the
            ' user's locale.
            Dim rvCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(mcConstCultureInfo)

            Try
                Dim rvItemX As ListViewItem = CType(ivX, ListViewItem)
                Dim rvItemY As ListViewItem = CType(ivY, ListViewItem)

                Dim rvValueX, rvValueY As String

                If rvItemX.SubItems.Count <= _ColumnNumber Then
                    rvValueX = ""
                Else
                    rvValueX = rvItemX.SubItems(_ColumnNumber).Text
                End If

                If rvItemY.SubItems.Count <= _ColumnNumber Then
                    rvValueY = ""
                Else
                    rvValueY = rvItemY.SubItems(_ColumnNumber).Text
                End If

                'Ordenação ascendente?
                If _SortOrder = SortOrder.Ascending Then
                    ' Numbers are compared only when both values are numeric, and dates only when
                    ' both are dates. Mixed values fall back to a text comparison.
                    If IsNumeric(rvValueX) And IsNumeric(rvValueY) Then
                        Return CDbl(rvValueX).CompareTo(CDbl(rvValueY))
                    ElseIf IsDate(rvValueX) And IsDate(rvValueY) Then
                        Return Date.Parse(rvValueX).CompareTo(Date.Parse(rvValueY))
                    Else
                        Return String.Compare(rvValueX, rvValueY)
                    End If
                End If

                'Senão, a ordenação é descendente
                If IsNumeric(rvValueX) And IsNumeric(rvValueY) Then
                    ' Descending order swaps the operands rather than negating the result.
                    Return CDbl(rvValueY).CompareTo(CDbl(rvValueX))
                ElseIf IsDate(rvValueX) And IsDate(rvValueY) Then
                    Return Date.Parse(rvValueY).CompareTo(Date.Parse(rvValueX))
                Else
                    Return String.Compare(rvValueY, rvValueX)
                End If

            Catch ex As Exception
            Finally
                System.Threading.Thread.CurrentThread.CurrentCulture = rvCulture
            End Try
            ' Returned when a comparison throws.
            Return -1

        End Function

    End Class

#End Region

End Class
