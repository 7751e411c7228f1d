''' <summary>One test for each thing the game does, then the rules that those rest on.</summary>
Public Class GameTests

    ''' <summary>
    ''' Takes Object so that a late-bound result of Member can be passed straight in, and the cast
    ''' fails for any image that is not a Bitmap.
    ''' </summary>
    Shared Function Pixel(ByVal Img As Object, ByVal X As Integer, ByVal Y As Integer) As Color
        Return CType(Img, Bitmap).GetPixel(X, Y)
    End Function

    <Fact>
    Sub StartRunsTheGameWithTheCannonAtTheBottomLeft()
        Using Form = Start()
            Dim Box As PictureBox = Member(Form, "GameBox")
            Dim CannonImg As Image = Member(Form, "CannonImg")
            Assert.Equal("飞机打大炮", Form.Text)
            Assert.True(Member(Form, "GameRunning") AndAlso Member(Form, "Timer1").Enabled)
            Assert.Equal(0, Member(Form, "FiredCount") + Member(Form, "HitCount"))
            ' MyCannon holds the cannon's bottom right corner, so an X equal to the art's width
            ' puts its left edge at 0.
            Assert.Equal(New Point(CannonImg.Width, Box.Height), Member(Form, "MyCannon"))
            Tick(Form)
            ' The plane moves 10 px left each tick, so after one tick from x 0 it is at -10.
            Assert.Equal(New Point(-10, 0), Member(Form, "MyPlane"))
            Assert.Equal(Pixel(CannonImg, 0, 0), Pixel(Box.Image, 1, Box.Height - 10))
        End Using
    End Sub

    <Fact>
    Sub TheProgramLoopsTheBackgroundSound()
        ' Runs the built program under mono and polls the sound server every 200 ms until two
        ' distinct stream ids appear, the program exits or 20 seconds pass.
        Using Program = Launch()
            ' Each pass of the loop opens a new stream, so a second one shows that it loops.
            Dim Seen As New HashSet(Of String)
            Dim Deadline As Date = Date.Now.AddSeconds(20)
            Do While Seen.Count < 2 AndAlso Date.Now < Deadline AndAlso Not Program.HasExited
                Seen.UnionWith(SoundStreams(Program.Id))
                Threading.Thread.Sleep(200)
            Loop
            ' Kills the program so that no game outlives the test.
            If Not Program.HasExited Then Program.Kill()
            Assert.Equal(2, Seen.Count)
        End Using
    End Sub

    <Fact>
    Sub ArrowsMoveTheCannonTenPixelsAndLeftStopsAtTheEdge()
        Using Form = Start()
            Dim Width As Integer = Member(Form, "CannonImg").Width
            Press(Form, Keys.Right)
            Press(Form, Keys.Right)
            Press(Form, Keys.Left)
            ' Each arrow moves 10 px, so Right, Right, Left from the start gives Width + 20 - 10.
            Assert.Equal(Width + 10, Member(Form, "MyCannon").X)
            ' 5 px from the edge, Left puts the left edge at 0 and not below.
            SetMember(Form, "MyCannon", New Point(Width + 5, 0))
            Press(Form, Keys.Left)
            Assert.Equal(Width, Member(Form, "MyCannon").X)
        End Using
    End Sub

    <Fact>
    Sub SpaceAndUpFireACentredShellThatRisesAndLeavesAtTheTop()
        Using Form = Start()
            Dim Idle As Color = Pixel(Member(Form, "CannonImg"), 0, 0)
            Dim Cannon As Point = Member(Form, "MyCannon")
            ' Member returns the form's own list, so changes made through Balls reach the game.
            Dim Balls As List(Of Point) = Member(Form, "ListBall")
            Press(Form, Keys.Space)
            Press(Form, Keys.Up)
            Assert.Equal(2, Member(Form, "FiredCount"))
            ' While firing, the cannon art changes, so its first pixel differs from the idle art.
            Assert.NotEqual(Idle, Pixel(Member(Form, "CannonImg"), 0, 0))
            ' The cannon's centre is at X - 25, so the 10 px shell starts at X - 30. Its top
            ' starts at Y - 60 - 20 = Y - 80 and has risen to Y - 70 after one tick.
            Tick(Form)
            ' The cannon is 50 x 60 and a shell 10 x 20.
            Assert.Equal({New Point(Cannon.X - 30, Cannon.Y - 70), New Point(Cannon.X - 30, Cannon.Y - 70)}, Balls)
            Press(Form, Keys.Left)
            ' Any later key puts the idle art back.
            Assert.Equal(Idle, Pixel(Member(Form, "CannonImg"), 0, 0))
            ' One more 10 px rise takes this shell to y -25, fully above the top, so the tick
            ' removes it.
            Balls(0) = New Point(0, -15)
            Tick(Form)
            Assert.Equal(1, Balls.Count)
        End Using
    End Sub

    <Fact>
    Sub AShellThatMeetsThePlaneCountsAHitAndSendsThePlaneRight()
        Using Form = Start()
            SetMember(Form, "MyPlane", New Point(300, 100))
            Dim Balls As List(Of Point) = Member(Form, "ListBall")
            ' Risen 10 px, the shell overlaps the bottom of the 40 px high plane by 5 px.
            Balls.Add(New Point(300, 145))
            Tick(Form)
            Assert.Equal(1, Member(Form, "HitCount"))
            Assert.Empty(Balls)
            ' After a hit, the plane re-enters at the right edge at a new height.
            Assert.Equal(Member(Form, "GameBox").Width, Member(Form, "MyPlane").X)
            Assert.InRange(CInt(Member(Form, "MyPlane").Y), 0, 329)
        End Using
    End Sub

    <Fact>
    Sub RectanglesThatOnlyShareAnEdgeDoNotCoincide()
        Using Form = Start()
            Dim Box As New Rectangle(0, 0, 10, 10)
            ' Each neighbour touches the box only along one side: right, left, below and above.
            For Each Beside As Rectangle In {New Rectangle(10, 0, 10, 10), New Rectangle(-10, 0, 10, 10), New Rectangle(0, 10, 10, 10), New Rectangle(0, -10, 10, 10)}
                Assert.False(Form.IsCoincide(Box, Beside))
            Next
        End Using
    End Sub

    <Fact>
    Sub ThePlaneWrapsOnlyOnceFullyOffTheLeft()
        Using Form = Start()
            SetMember(Form, "MyPlane", New Point(-90, 0))
            Tick(Form)
            ' At -100 the 100 px wide plane's right edge is at 0, so it has not yet wrapped.
            Assert.Equal(-100, Member(Form, "MyPlane").X)
            Tick(Form)
            Assert.Equal(Member(Form, "GameBox").Width, Member(Form, "MyPlane").X)
        End Using
    End Sub

    <Fact>
    Sub From198HitsThePlaneDropsACentredShellEveryTickThatFallsAndLeaves()
        Using Form = Start()
            Dim Enemy As List(Of Point) = Member(Form, "Enemy")
            SetMember(Form, "HitCount", 198)
            SetMember(Form, "MyPlane", New Point(500, 0))
            Tick(Form)
            ' Dropped under the middle of the 100 px wide plane, which had moved to 490, then fallen.
            Assert.Equal(New Point(535, 10), Assert.Single(Enemy))
            ' Each tick drops one more shell under the plane, so there are three after these
            ' ticks.
            Tick(Form, 2)
            ' Five px above the bottom, this shell falls out on the next tick while a fourth is
            ' dropped, so the count stays 3.
            Enemy(0) = New Point(500, Member(Form, "GameBox").Height - 5)
            Tick(Form)
            Assert.Equal(3, Enemy.Count)
            ' The plane has been at 490, 480, 470 and 460, so the shells that remain are at 525,
            ' 515 and 505, none at 500.
            Assert.DoesNotContain(Enemy, Function(Shell) Shell.X = 500)
        End Using
    End Sub

    <Fact>
    Sub ACannonShellAndAFallingShellRemoveEachOther()
        Using Form = Start()
            ' Placed at x 800, the plane stays clear of x 300, and with no hits it drops nothing.
            SetMember(Form, "MyPlane", New Point(800, 0))
            Dim Enemy As List(Of Point) = Member(Form, "Enemy")
            Member(Form, "ListBall").Add(New Point(300, 300))
            ' After one tick the rising shell is at y 290 and the falling one at 285, so they
            ' overlap and both are removed.
            Enemy.Add(New Point(300, 275))
            Tick(Form)
            Assert.Empty(Member(Form, "ListBall"))
            Assert.DoesNotContain(Enemy, Function(Shell) Shell.X = 300)
        End Using
    End Sub

    ''' <summary>
    ''' Ends the game through a real collision, so the form's own game-over path runs.
    ''' </summary>
    Shared Sub EndGame(ByVal Form As Form1)
        Dim Cannon As Point = Member(Form, "MyCannon")
        ' It falls 10 px onto the top left corner of the 50 x 60 cannon.
        Member(Form, "Enemy").Add(New Point(Cannon.X - 50, Cannon.Y - 75))
        Tick(Form)
    End Sub

    <Fact>
    Sub AFallingShellOnTheCannonStopsTheTimerAndTheGame()
        Using Form = Start()
            EndGame(Form)
            Assert.False(Member(Form, "GameRunning") OrElse Member(Form, "Timer1").Enabled)
        End Using
    End Sub

    <Fact>
    Sub OtherKeysDoNothingAndAfterGameOverOnlyEnterStartsANewGame()
        Using Form = Start()
            Dim Cannon As Point = Member(Form, "MyCannon")
            Press(Form, Keys.Down)
            Assert.Equal(Cannon, Member(Form, "MyCannon"))
            ' This shot makes FiredCount 1, and the Space pressed after game over must not raise
            ' it.
            Press(Form, Keys.Space)
            ' A nonzero hit count lets the test show that Enter resets it as well.
            SetMember(Form, "HitCount", 3)
            EndGame(Form)
            Press(Form, Keys.Space)
            Assert.False(Member(Form, "GameRunning"))
            Assert.Equal(1, Member(Form, "FiredCount"))
            Press(Form, Keys.Enter)
            Assert.True(Member(Form, "GameRunning") AndAlso Member(Form, "Timer1").Enabled)
            Assert.Equal(0, Member(Form, "FiredCount") + Member(Form, "HitCount"))
        End Using
    End Sub
End Class
