''' <summary>
''' Runs Form1 and Form2 under a display as the program joins them. A WinForms timer answers the
''' modal dialog and message boxes, so no test waits on a person.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' PlayedForm makes the protected OnKeyDown callable, so a test can press keys directly without
    ''' needing keyboard focus.
    ''' </summary>
    Private Class PlayedForm
        Inherits Form1
        Public Sub Press(ByVal key As Keys)
            OnKeyDown(New KeyEventArgs(key))
        End Sub
    End Class

    ''' <summary>
    ''' Looks the field up on GetType(Form1) rather than form.GetType(), because a derived type such
    ''' as PlayedForm does not return its base class's private fields through GetField. A wrong name
    ''' gives Nothing from GetField, and GetValue on it then throws.
    ''' </summary>
    Private Shared Function Field(ByVal form As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ''' <summary>The text of Mono's message box, which draws it itself.</summary>
    Private Shared Function MessageText(ByVal box As Form) As String
        Return box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
    End Function

    ''' <summary>Runs action with tick called every 20 ms, and the modal form open then, if any.</summary>
    Private Shared Sub WithTicks(ByVal action As Action, ByVal tick As Action(Of Form))
        Using timer As New Timer
            timer.Interval = 20
            ' Each tick passes on the last visible modal form in OpenForms, or Nothing. Tick still
            ' runs with Nothing, so callers can watch the main form between dialogs.
            AddHandler timer.Tick, Sub()
                                       Dim modal As Form = Nothing
                                       For Each f As Form In Application.OpenForms
                                           If f.Modal AndAlso f.Visible Then modal = f
                                       Next
                                       tick(modal)
                                   End Sub
            ' The timer starts before action because PerformClick blocks inside the modal loops of
            ' ShowDialog and MessageBox. Those loops pump messages, which is what lets the ticks
            ' fire. Ending the Using disposes the timer and stops it.
            timer.Start()
            action()
        End Using
    End Sub

    Private Shared Function ScreenColor(ByVal panel As Control, ByVal x As Integer, ByVal y As Integer) As Color
        ' DoEvents lets pending paints finish before the capture, or the pixel could be stale. The
        ' capture reads the real screen, so the form must be shown and not covered.
        Application.DoEvents()
        Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap)
            g.CopyFromScreen(panel.PointToScreen(New Point(x, y)), Point.Empty, New Size(1, 1))
            Return bitmap.GetPixel(0, 0)
        End Using
    End Function

    <Fact>
    Public Sub StartOpensTheDesignedWindow()
        Using form As New Form1
            form.Show()
            Assert.Equal("Maze", form.Text)
            Assert.Equal(New Size(416, 416), form.Panel1.ClientSize)
            Assert.Equal("Create", form.Button1.Text)
            Assert.Equal(Color.Blue.ToArgb(), ScreenColor(form.Panel1, 208, 208).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CreateCarvesAndSolvesAMazeOfTheChosenRoadLength()
        Using form As New Form1
            form.Show()
            Dim titles As New List(Of String)
            Dim disabledWhileCarving As Boolean = True
            Dim message As String = Nothing
            Dim offered As Integer = 0
            ' The ticks see three phases in turn: Form2 is answered first, the carving title is
            ' sampled after that, and the final message box is read and closed last.
            WithTicks(AddressOf form.Button1.PerformClick, _
                Sub(modal)
                    If TypeOf modal Is Form2 Then
                        Dim dialog As Form2 = modal
                        offered = dialog.RoadLength
                        dialog.RadioButton7.Checked = True
                        dialog.Button1.PerformClick()
                    ElseIf modal IsNot Nothing Then
                        message = MessageText(modal)
                        modal.Close()
                    ElseIf form.Text.StartsWith("Maze - 作成中") Then
                        titles.Add(form.Text)
                        ' The And accumulates across samples, so one sample with Button1 enabled
                        ' makes the flag False for good.
                        disabledWhileCarving = disabledWhileCarving And Not form.Button1.Enabled
                    End If
                End Sub)

            Assert.Equal(6, offered)
            Assert.NotEmpty(titles)
            Assert.True(disabledWhileCarving)
            ' The message must quote exactly this count, and it must end in 1, for example 21 or
            ' 31.
            Dim shortest As Integer = form.Resolve(0, 0)
            Assert.Equal(1, shortest Mod 10)
            Assert.Matches("^\d+ 個のタイルを作成しました \( 正しいタイルは " & shortest & " 個です \)\. 難易度 = \d+$", message)
            Assert.Equal("Maze", form.Text)
            Assert.True(form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EachSettingGivesTheRoadLengthItShows()
        Using dialog As New Form2
            ' The typed For Each throws InvalidCastException if GroupBox1 holds anything but
            ' RadioButtons, and CInt throws on a non-numeric caption.
            For Each choice As RadioButton In dialog.GroupBox1.Controls
                choice.Checked = True
                Assert.Equal(CInt(choice.Text), dialog.RoadLength)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheDialogMakesNoMaze()
        Using form As New Form1
            form.Show()
            Dim boxes As Integer = 0
            WithTicks(AddressOf form.Button1.PerformClick, _
                Sub(modal)
                    ' Every modal form is counted, so a message box after closing the dialog would
                    ' raise boxes to 2 and fail the test.
                    If modal IsNot Nothing Then
                        boxes += 1
                        modal.Close()
                    End If
                End Sub)
            Assert.Equal(1, boxes)
            ' The three-argument Resolve is expected to give 0 here, since no maze was carved.
            Assert.Equal(0, form.Resolve(0, 0, 0))
            Assert.Equal("Maze", form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ArrowKeysWalkTheRoadOnly()
        Using form As New PlayedForm
            form.Show()
            ' The array is a reference, so these writes change the form's own grid, setting cells
            ' (0..6, 0) to 1 before any key is pressed.
            Dim geometry As Byte(,) = Field(form, "geometry")
            For i As Integer = 0 To 6
                geometry(i, 0) = 1
            Next
            Assert.Equal(Color.Gray.ToArgb(), ScreenColor(form.Panel1, 176, 208).ToArgb())

            ' Each of these keys leads off the marked row or outside the grid, so the position
            ' must stay at (0, 0).
            For Each stopped As Keys In {Keys.Down, Keys.Up, Keys.Left}
                form.Press(stopped)
                Assert.Equal(New Point(0, 0), New Point(Field(form, "xPos"), Field(form, "yPos")))
            Next
            form.Press(Keys.Right)

            Assert.Equal(New Point(1, 0), New Point(Field(form, "xPos"), Field(form, "yPos")))
            ' Moving marks the new cell in walked with 1.
            Assert.Equal(1, CType(Field(form, "walked"), Byte(,))(1, 0))
            ' The zoomed view follows: the start cell now stands left of the player.
            Assert.Equal(Color.DarkRed.ToArgb(), ScreenColor(form.Panel1, 176, 208).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub WalkingTheRouteToTheGoalScoresAThousand()
        Using form As New PlayedForm
            form.Show()
            form.CreateMaze()
            Dim geometry As Byte(,) = Field(form, "geometry")
            ' The route is worked out from the form's own freshly carved grid before any key is
            ' pressed.
            Dim route As List(Of Keys) = RouteToGoal(geometry)
            Dim scores As New List(Of String)
            WithTicks(Sub()
                          For Each key As Keys In route
                              form.Press(key)
                          Next
                      End Sub, _
                Sub(modal)
                    ' Exactly one message box, holding the score, is expected while the route is
                    ' walked.
                    If modal IsNot Nothing Then
                        scores.Add(MessageText(modal))
                        modal.Close()
                    End If
                End Sub)
            Assert.Equal({"あなたのスコア : 1000"}, scores)
        End Using
    End Sub

    ''' <summary>The keys of the one route on the road from (0, 0) to (240, 240).</summary>
    Private Shared Function RouteToGoal(ByVal geometry As Byte(,)) As List(Of Keys)
        ' A breadth-first search where from maps each reached point to the point it was reached
        ' from. The start maps to itself so it counts as visited.
        Dim from As New Dictionary(Of Point, Point)
        Dim queue As New Queue(Of Point)
        queue.Enqueue(Point.Empty)
        from(Point.Empty) = Point.Empty
        Dim goal As New Point(240, 240)
        ' If the goal cannot be reached, the queue empties and Dequeue throws
        ' InvalidOperationException, so the test fails instead of looping forever.
        While Not from.ContainsKey(goal)
            Dim p As Point = queue.Dequeue()
            For Each d As Size In {New Size(1, 0), New Size(-1, 0), New Size(0, 1), New Size(0, -1)}
                Dim n As Point = p + d
                ' AndAlso checks the bounds before geometry is indexed, so no index ever falls
                ' outside the grid.
                If n.X >= 0 AndAlso n.Y >= 0 AndAlso n.X <= 240 AndAlso n.Y <= 240 _
                        AndAlso geometry(n.X, n.Y) = 1 AndAlso Not from.ContainsKey(n) Then
                    from(n) = p
                    queue.Enqueue(n)
                End If
            Next
        End While
        Dim route As New List(Of Keys)
        Dim at As Point = goal
        ' Walks back from the goal, inserting at the front so the keys come out in forward order.
        ' For example, with at = (240, 240) and before = (239, 240), X grew by one, so Right is
        ' inserted.
        While at <> Point.Empty
            Dim before As Point = from(at)
            route.Insert(0, If(at.X > before.X, Keys.Right, If(at.X < before.X, Keys.Left, If(at.Y > before.Y, Keys.Down, Keys.Up))))
            at = before
        End While
        Return route
    End Function

End Class
