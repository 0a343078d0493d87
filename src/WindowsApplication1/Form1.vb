' Generates a random maze on a 241-by-241 cell grid, lets the user walk it with the arrow keys,
' and scores the walk. CreateMaze carves corridors of roadLength cells between lattice nodes by a
' random walk from the start corner. It starts over if it does not reach the goal corner in time,
' then Resolve measures the start-to-goal path. The geometry grid is shared by carving, solving,
' key handling and drawing, while walked, xPos, yPos and steps hold the player's progress.
' RefreshScreen shows a zoomed view around the player and DrawWalked overlays a one-pixel-per-cell
' map of the visited cells.
Imports System.Drawing.Drawing2D
Namespace WindowsApplication1
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Public Class MyButton
        Inherits System.Windows.Forms.Button
        ''' <summary>
        ''' Reports the four arrow keys as input keys, so a focused button receives them as key
        ''' presses instead of using them to move focus.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If keyData = Keys.Right Or keyData = Keys.Left Or keyData = Keys.Down Or keyData = Keys.Up Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class

    ''' <summary>
    ''' Cell grids indexed (x, y). geometry holds wallGeo or roadGeo, and walked holds 1 for cells
    ''' the player has entered. Only indices 0 to 240 are used, because goalX and goalY bound every
    ''' move.
    ''' </summary>
    Private geometry(255, 255) As Byte
    Private walked(255, 255) As Byte
    ''' <summary>
    ''' Corridor length in cells between maze nodes. Nodes sit at multiples of it, so it must divide
    ''' 240 for the walk to land exactly on the goal.
    ''' </summary>
    Private roadLength As Integer = 6
    Private Const wallGeo As Byte = 0
    Private Const roadGeo As Byte = 1

    Private xPos As Integer = 0
    Private yPos As Integer = 0

    ''' <summary>
    ''' Pixel size of a tile in the zoomed view, also used as the pixel offset of the overview map.
    ''' </summary>
    Private Const blockLength As Integer = 32
    Private Const startX As Integer = 0
    Private Const startY As Integer = 0

    Private Const goalX As Integer = 240
    Private Const goalY As Integer = 240
    Private Const viewRound As Integer = 6

    Private creating As Boolean = False

    ''' <summary>
    ''' probed counts carved road cells, shortest counts the cells on the start-to-goal path
    ''' including both ends, and steps counts the cells the player has entered including the start.
    ''' </summary>
    Private probed As Integer = 0
    Private shortest As Integer = 0
    Private steps As Integer = 0

    Private Const appTitle As String = "Maze"
    Private Const creatingTitle As String = "Maze - 作成中( {0} 個のタイル )"
    Private Const resolvingTitle As String = "Maze - 解いています..."

    ''' <summary>
    ''' Seconds allowed for one carving attempt, shrinking as corridors lengthen: 240 \ 36 = 6 s for
    ''' length 6 and 240 \ 4 = 60 s for length 2.
    ''' </summary>
    Private timeLimit As Integer = 240 \ (roadLength * roadLength)

    ' 迷路を解く
    ' ( 終了地点に来たら進んだ歩数を返す ; たどり着けなかったら 0 を返す )
    Public Function Resolve(ByVal x As Integer, ByVal y As Integer, ByVal direction As Byte) As Integer

        ' Depth-first search. direction is the move that led here (0 right, 1 left, 2 down, 3 up),
        ' and the branch that would reverse it is skipped. Carving only ever opens a corridor into
        ' a wall node, so the corridors form a tree, and skipping the way back is enough to avoid
        ' revisiting; the path found is the only one. Each level adds roadLength, so k corridors
        ' return (k + 1) * roadLength, and 0 means the goal is unreachable from here.
        If x = goalX And y = goalY Then
            Return roadLength
        End If

        If direction <> 1 Then
            If x + roadLength <= goalX Then
                ' The cell next to the node is road only if the corridor toward that neighbour was
                ' carved.
                If geometry(x + 1, y) = roadGeo Then
                    ' This local steps hides the field of the same name.
                    Dim steps As Integer = Resolve(x + roadLength, y, 0)
                    If steps > 0 Then
                        Return steps + roadLength
                    End If
                End If
            End If
        End If

        If direction <> 0 Then
            If x - roadLength >= 0 Then
                If geometry(x - 1, y) = roadGeo Then
                    Dim steps As Integer = Resolve(x - roadLength, y, 1)
                    If steps > 0 Then
                        Return steps + roadLength
                    End If
                End If
            End If
        End If

        If direction <> 3 Then
            If y + roadLength <= goalY Then
                If geometry(x, y + 1) = roadGeo Then
                    Dim steps As Integer = Resolve(x, y + roadLength, 2)
                    If steps > 0 Then
                        Return steps + roadLength
                    End If
                End If
            End If
        End If

        If direction <> 2 Then
            If y - roadLength >= 0 Then
                If geometry(x, y - 1) = roadGeo Then
                    Dim steps As Integer = Resolve(x, y - roadLength, 3)
                    If steps > 0 Then
                        Return steps + roadLength
                    End If
                End If
            End If
        End If

        Return 0
    End Function

    ' 迷路を解く
    ' ( ゴールにたどり着けても行き止まりのルートは除く
    '   かつ一番短いルートを採用する )
    Public Function Resolve(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Converts the raw count into cells on the path including both ends: 1 + (k + 1) * L - L =
        ' 1 + k * L, so 80 corridors of 6 give 481.
        Return 1 + Me.Resolve(x, y, 0) - roadLength
    End Function

    ' 迷路を作成する
    Public Sub CreateMaze()
        Dim created As Boolean = False

        ' Each pass is one attempt from an empty grid, repeated until an attempt reaches the goal
        ' within timeLimit.
        While created = False
            Dim g As Graphics = Panel1.CreateGraphics
            Dim p As New Pen(Color.White)
            g.Clear(Color.Gray)

            Me.probed = 0
            Me.shortest = 0
            Me.steps = 0
            Me.Text = String.Format(creatingTitle, Me.probed)

            Dim rnd As New Random

            Dim x As Integer = startX
            Dim y As Integer = startY
            Array.Clear(geometry, 0, geometry.Length)
            Array.Clear(walked, 0, walked.Length)
            geometry(startX, startY) = roadGeo
            Me.probed += 1

            Dim startTime As DateTime = DateTime.Now

            ' Each iteration picks a random direction. It then follows an existing corridor,
            ' carves a new one into a wall node, or does nothing when the move would leave the
            ' grid or reach an opened node with no corridor.
            While x <> goalX Or y <> goalY

                Dim i, j As Integer

                Select Case rnd.Next(0, 4)
                    Case 0
                        ' 右
                        If x + roadLength <= goalX Then
                            If geometry(x + 1, y) = roadGeo Then
                                x += roadLength
                            Else
                                ' Carving only into an untouched node keeps the corridors a tree.
                                ' The line is drawn at one pixel per cell.
                                If geometry(x + roadLength, y) = wallGeo Then
                                    For i = 1 To roadLength
                                        geometry(x + i, y) = roadGeo
                                    Next
                                    g.DrawLine(p, x, y, x + roadLength, y)
                                    x += roadLength
                                    Me.probed += roadLength
                                    Me.Text = String.Format(creatingTitle, Me.probed)
                                End If
                            End If
                        End If
                    Case 1
                        ' 左
                        If x - roadLength >= 0 Then
                            If geometry(x - 1, y) = roadGeo Then
                                x -= roadLength
                            Else
                                If geometry(x - roadLength, y) = wallGeo Then
                                    For i = 1 To roadLength
                                        geometry(x - i, y) = roadGeo
                                    Next
                                    g.DrawLine(p, x, y, x - roadLength, y)
                                    x -= roadLength
                                    Me.probed += roadLength
                                    Me.Text = String.Format(creatingTitle, Me.probed)
                                End If
                            End If
                        End If
                    Case 2
                        ' 下
                        If y + roadLength <= goalY Then
                            If geometry(x, y + 1) = roadGeo Then
                                y += roadLength
                            Else
                                If geometry(x, y + roadLength) = wallGeo Then
                                    For j = 1 To roadLength
                                        geometry(x, y + j) = roadGeo
                                    Next
                                    g.DrawLine(p, x, y, x, y + roadLength)
                                    y += roadLength
                                    Me.probed += roadLength
                                    Me.Text = String.Format(creatingTitle, Me.probed)
                                End If
                            End If
                        End If
                    Case 3
                        ' 上
                        If y - roadLength >= 0 Then
                            If geometry(x, y - 1) = roadGeo Then
                                y -= roadLength
                            Else
                                If geometry(x, y - roadLength) = wallGeo Then
                                    For j = 1 To roadLength
                                        geometry(x, y - j) = roadGeo
                                    Next
                                    g.DrawLine(p, x, y, x, y - roadLength)
                                    y -= roadLength
                                    Me.probed += roadLength
                                    Me.Text = String.Format(creatingTitle, Me.probed)
                                End If
                            End If
                        End If
                End Select

                ' Keeps the form responsive while carving. A repaint now goes through
                ' Panel1_Paint, which shows the partial maze because creating is set.
                Application.DoEvents()
                ' タイムオーバー
                Dim elapsedTime As TimeSpan = DateTime.Now.Subtract(startTime)
                ' On timeout the walker is not at the goal, so the outer loop starts a fresh maze.
                If elapsedTime.TotalSeconds > Me.timeLimit Then
                    Exit While
                End If
            End While

            If x = goalX And y = goalY Then
                Me.xPos = startX
                Me.yPos = startY
                Me.walked(startX, startY) = 1
                ' steps starts at 1 to count the start cell the way shortest does, so walking
                ' exactly the shortest path scores 1000.
                Me.steps = 1
                Me.Text = resolvingTitle
                Application.DoEvents()

                Me.shortest = Me.Resolve(startX, startY)
                Me.Text = appTitle

                created = True
            End If

            p.Dispose()
            g.Dispose()
        End While

    End Sub

    ' 作成ボタンがクリック
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dialog As New Form2
        If dialog.ShowDialog(Me) = DialogResult.OK Then

            ' While creating is True, Panel1_Paint shows the carving instead of the game view.
            creating = True

            Me.roadLength = dialog.RoadLength
            ' Recomputed because the field initializer used the default length of 6.
            timeLimit = 240 \ (roadLength * roadLength)

            ' Disabled because the DoEvents call inside CreateMaze could otherwise let a second
            ' click start another creation.
            Me.Button1.Enabled = False
            Me.CreateMaze()
            ' Difficulty grows with the square of carved cells and falls with path length; 241 *
            ' 241 is the cell count of the 0..240 square. For length 6 a fully carved grid has 41
            ' * 41 nodes, giving probed = 1 + 1680 * 6 = 10081. With shortest 481 this is 10081² *
            ' 10 / (58081 * 481), about 36.
            MessageBox.Show(Me, _
                String.Format("{0} 個のタイルを作成しました ( 正しいタイルは {1} 個です ). 難易度 = {2}", _
                    probed, shortest, CInt(probed * probed * 10.0 / (241 * 241 * shortest))), _
                Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            creating = False

            Me.Button1.Enabled = True
            Me.Refresh()
        End If
        dialog.Dispose()

    End Sub

    ' 自分が歩いた軌跡を描画する
    Private Sub DrawWalked(ByVal g As Graphics)
        Dim i0, j0 As Integer
        Dim i As Integer = Math.Max(0, Me.xPos - 60)
        Dim j As Integer = Math.Max(0, Me.yPos - 60)
        i0 = Math.Min(Me.xPos + 60, Me.walked.GetUpperBound(0))
        j0 = Math.Min(Me.yPos + 60, Me.walked.GetUpperBound(1))

        Dim p1 As New Pen(Color.Red)
        Dim p2 As New Pen(Color.White)
        p2.DashStyle = DashStyle.Dot
        ' The overview map is shifted by blockLength pixels, so cell (x, y) lands at pixel (x +
        ' 32, y + 32). It covers 60 cells around the player, and the red frame outlines the 0..240
        ' maze area.
        g.DrawRectangle(p1, startX + blockLength - 1, startY + blockLength - 1, goalX - startX + 2, goalY - startY + 2)

        For y As Integer = j To j0
            For x As Integer = i To i0
                If Me.walked(x, y) = 1 Then
                    ' A one-pixel dotted diagonal marks each visited cell, and the player's cell
                    ' gets a 3-by-3 green square centred on it.
                    g.DrawLine(p2, _
                        x + blockLength, y + blockLength, _
                        x + blockLength + 1, y + blockLength + 1)
                End If
                If y = Me.yPos AndAlso x = Me.xPos Then
                    Dim b As New SolidBrush(Color.Green)
                    g.FillRectangle(b, x + blockLength - 1, y + blockLength - 1, 3, 3)
                    b.Dispose()
                End If
            Next
        Next

        p1.Dispose()
        p2.Dispose()
    End Sub

    ' 画面を再描画する
    Private Sub RefreshScreen()
        Dim g As Graphics = Panel1.CreateGraphics

        Dim backgroundBrush As New SolidBrush(Color.Gray)
        Dim roadBrush As New SolidBrush(Color.DarkRed)
        Dim meBrush As New SolidBrush(Color.Blue)

        g.FillRectangle(backgroundBrush, 0, 0, Panel1.Width, Panel1.Height)

        Dim i As Integer = Math.Max(0, xPos - viewRound)
        Dim j As Integer = Math.Max(0, yPos - viewRound)
        Dim i0 As Integer = Math.Min(xPos + viewRound, geometry.GetUpperBound(0))
        Dim j0 As Integer = Math.Min(yPos + viewRound, geometry.GetUpperBound(1))

        Dim xx As Integer = 0
        Dim yy As Integer = 0

        ' Near the top or left edge the tiles shift right or down by the missing columns or rows,
        ' so the player's tile stays viewRound tiles from the edge. For example, xPos 2 gives xx =
        ' 4 * 32 = 128, placing the player's column at 192 px.
        If xPos - viewRound >= startX Then
            xx = 0
        Else
            xx = -(xPos - viewRound) * blockLength
        End If

        If yPos - viewRound >= startY Then
            yy = 0
        Else
            yy = -(yPos - viewRound) * blockLength
        End If

        Dim rect As New Rectangle(0, 0, blockLength, blockLength)
        rect.Y = yy
        For y As Integer = j To j0
            rect.X = xx
            For x As Integer = i To i0
                If geometry(x, y) = roadGeo Then
                    g.FillRectangle(roadBrush, rect)
                End If

                If x = goalX AndAlso y = goalY Then
                    Dim b As New SolidBrush(Color.Yellow)
                    g.FillRectangle(b, rect)
                    b.Dispose()
                End If

                rect.X = rect.X + blockLength
            Next
            rect.Y = rect.Y + blockLength
        Next

        ' The player marker goes at the panel centre, and the overview map is drawn last, on top
        ' of everything.
        g.FillRectangle(meBrush, (Panel1.Width \ 2) - (blockLength \ 2), (Panel1.Height \ 2) - (blockLength \ 2), blockLength, blockLength)
        meBrush.Dispose()
        roadBrush.Dispose()
        backgroundBrush.Dispose()

        DrawWalked(g)
        g.Dispose()
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Right
                ' Moves one cell at a time and only onto road. The bound test keeps the neighbour
                ' index inside the grid, and every move counts a step, so backtracking lowers the
                ' score.
                If xPos < goalX AndAlso geometry(xPos + 1, yPos) = roadGeo Then
                    xPos += 1
                    walked(xPos, yPos) = 1
                    steps += 1
                    RefreshScreen()
                End If
            Case Keys.Left
                If xPos > 0 AndAlso geometry(xPos - 1, yPos) = roadGeo Then
                    xPos -= 1
                    walked(xPos, yPos) = 1
                    steps += 1
                    RefreshScreen()
                End If
            Case Keys.Down
                If yPos < goalY AndAlso geometry(xPos, yPos + 1) = roadGeo Then
                    yPos += 1
                    walked(xPos, yPos) = 1
                    steps += 1
                    RefreshScreen()
                End If
            Case Keys.Up
                If yPos > 0 AndAlso geometry(xPos, yPos - 1) = roadGeo Then
                    yPos -= 1
                    walked(xPos, yPos) = 1
                    steps += 1
                    RefreshScreen()
                End If
        End Select
        e.Handled = True

        ' Score is shortest path over steps taken, scaled by 1000 with integer division; for
        ' example, 481 * 1000 \ 601 = 800.
        If xPos = goalX AndAlso yPos = goalY Then
            MessageBox.Show(Me, _
                "あなたのスコア : " & CStr((shortest * 1000) \ steps), _
                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        ' During creation the whole carved area is redrawn from geometry at one pixel per cell,
        ' because lines drawn through CreateGraphics are not kept across repaints.
        If creating Then
            Dim g As Graphics = Panel1.CreateGraphics
            Dim p As New Pen(Color.White)
            p.DashStyle = DashStyle.Dot
            g.Clear(Color.Gray)
            For y As Integer = startY To goalY
                For x As Integer = startX To goalX
                    If Me.geometry(x, y) = roadGeo Then
                        g.DrawLine(p, x, y, x + 1, y + 1)
                    End If
                Next
            Next
            p.Dispose()
            g.Dispose()
        Else
            RefreshScreen()
        End If
    End Sub

End Class
End Namespace
