''' <summary>One test a job of shared/jobs.md, then the rules that the jobs rest on.</summary>
Public Class GameTests

    Shared Function Pixel(ByVal Img As Object, ByVal X As Integer, ByVal Y As Integer) As Integer
        Return CType(Img, Bitmap).GetPixel(X, Y).ToArgb()
    End Function

    <Fact>
    Sub StartRunsTheGameWithTheCannonAtTheBottomLeft()
        Using Form = Start()
            Dim Box As PictureBox = Member(Form, "GameBox")
            Dim CannonImg As Image = Member(Form, "CannonImg")
            Assert.Equal("飞机打大炮", Form.Text)
            Assert.True(Member(Form, "GameRunning"))
            Assert.True(Member(Form, "Timer1").Enabled)
            Assert.Equal(0, Member(Form, "FiredCount"))
            Assert.Equal(0, Member(Form, "HitCount"))
            Assert.Equal(New Point(CannonImg.Width, Box.Height), Member(Form, "MyCannon"))
            Tick(Form)
            Assert.Equal(New Point(-10, 0), Member(Form, "MyPlane"))
            Assert.Equal(Pixel(CannonImg, 0, 0), Pixel(Box.Image, 1, Box.Height - 10))
            Assert.Equal(Color.White.ToArgb(), Pixel(Box.Image, Box.Width \ 2, Box.Height \ 2))
        End Using
    End Sub

    <Fact>
    Sub TheProgramLoopsTheBackgroundSound()
        Using Program = Launch()
            ' Each pass of the loop opens a new stream, so a second stream shows that it loops.
            Dim Seen As New HashSet(Of String)
            Dim Deadline As Date = Date.Now.AddSeconds(20)
            Do While Seen.Count < 2 AndAlso Date.Now < Deadline AndAlso Not Program.HasExited
                Seen.UnionWith(SoundStreams(Program.Id))
                Threading.Thread.Sleep(200)
            Loop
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
            Assert.Equal(Width + 20, Member(Form, "MyCannon").X)
            Press(Form, Keys.Left)
            Assert.Equal(Width + 10, Member(Form, "MyCannon").X)
            ' Less than 10 px from the edge, Left puts the left edge at 0 and not below.
            SetMember(Form, "MyCannon", New Point(Width + 5, Member(Form, "MyCannon").Y))
            Press(Form, Keys.Left)
            Assert.Equal(Width, Member(Form, "MyCannon").X)
        End Using
    End Sub

    <Fact>
    Sub SpaceAndUpFireACentredShellThatRisesAndLeavesAtTheTop()
        Using Form = Start()
            Dim Idle As Integer = Pixel(Member(Form, "CannonImg"), 0, 0)
            Press(Form, Keys.Space)
            Press(Form, Keys.Up)
            Assert.Equal(2, Member(Form, "FiredCount"))
            Dim Balls As List(Of Point) = Member(Form, "ListBall")
            Dim Cannon As Point = Member(Form, "MyCannon")
            Dim CannonImg As Image = Member(Form, "CannonImg")
            Dim BallWidth As Integer = Member(Form, "BallImg").Width
            Assert.NotEqual(Idle, Pixel(CannonImg, 0, 0))
            Assert.Equal(2, Balls.Count)
            Assert.Equal(Cannon.X - CannonImg.Width \ 2, Balls(0).X + BallWidth \ 2)
            Assert.Equal(Cannon.Y - CannonImg.Height, Balls(0).Y)
            Tick(Form)
            Assert.Equal(Cannon.Y - CannonImg.Height - 10, Balls(0).Y)
            Press(Form, Keys.Left)
            Assert.Equal(Idle, Pixel(Member(Form, "CannonImg"), 0, 0))
            Balls(0) = New Point(Balls(0).X, 5 - Member(Form, "BallImg").Height)
            Tick(Form)
            Assert.Equal(1, Balls.Count)
        End Using
    End Sub

    <Fact>
    Sub AShellThatMeetsThePlaneCountsAHitAndSendsThePlaneRight()
        Using Form = Start()
            Dim PlaneHeight As Integer = Member(Form, "PlaneImg").Height
            SetMember(Form, "MyPlane", New Point(300, 100))
            Dim Balls As List(Of Point) = Member(Form, "ListBall")
            ' Risen 10 px, the shell overlaps the plane's bottom by 5 px.
            Balls.Add(New Point(300, 100 + PlaneHeight + 5))
            Tick(Form)
            Assert.Equal(1, Member(Form, "HitCount"))
            Assert.Empty(Balls)
            Dim Plane As Point = Member(Form, "MyPlane")
            Assert.Equal(Member(Form, "GameBox").Width, Plane.X)
            Assert.InRange(Plane.Y, 0, 369 - PlaneHeight)
        End Using
    End Sub

    <Fact>
    Sub RectanglesThatOnlyShareAnEdgeDoNotCoincide()
        Using Form = Start()
            Dim Box As New Rectangle(0, 0, 10, 10)
            Assert.False(Form.IsCoincide(Box, New Rectangle(10, 0, 10, 10)))
            Assert.False(Form.IsCoincide(Box, New Rectangle(0, 10, 10, 10)))
            Assert.False(Form.IsCoincide(Box, New Rectangle(-10, 0, 10, 10)))
            Assert.False(Form.IsCoincide(Box, New Rectangle(0, -10, 10, 10)))
            Assert.True(Form.IsCoincide(Box, New Rectangle(9, 9, 10, 10)))
        End Using
    End Sub

    <Fact>
    Sub ThePlaneFliesLeftAndWrapsOnlyOnceFullyOff()
        Using Form = Start()
            Dim Width As Integer = Member(Form, "PlaneImg").Width
            SetMember(Form, "MyPlane", New Point(10 - Width, 0))
            Tick(Form)
            Assert.Equal(-Width, Member(Form, "MyPlane").X)
            Tick(Form)
            Assert.Equal(Member(Form, "GameBox").Width, Member(Form, "MyPlane").X)
        End Using
    End Sub

    <Fact>
    Sub From198HitsThePlaneDropsACentredShellEveryTickThatFallsAndLeaves()
        Using Form = Start()
            Dim Height As Integer = Member(Form, "GameBox").Height
            SetMember(Form, "HitCount", 198)
            SetMember(Form, "MyPlane", New Point(500, 0))
            Tick(Form)
            Dim Enemy As List(Of Point) = Member(Form, "Enemy")
            ' Dropped under the plane, which had moved to 490, then fallen 10 px.
            Dim Centre As Integer = 490 + Member(Form, "PlaneImg").Width \ 2
            Assert.Equal(New Point(Centre - Member(Form, "EnemyImg").Width \ 2, 10), Assert.Single(Enemy))
            Tick(Form, 2)
            Assert.Equal(3, Enemy.Count)
            Enemy(0) = New Point(Enemy(0).X, Height - 5)
            Tick(Form)
            Assert.Equal(3, Enemy.Count)
            Assert.All(Enemy, Sub(Shell) Assert.InRange(Shell.Y, 0, Height))
        End Using
    End Sub

    <Fact>
    Sub ACannonShellAndAFallingShellRemoveEachOther()
        Using Form = Start()
            SetMember(Form, "MyPlane", New Point(800, 0))
            Dim Balls As List(Of Point) = Member(Form, "ListBall")
            Dim Enemy As List(Of Point) = Member(Form, "Enemy")
            Balls.Add(New Point(300, 300))
            Enemy.Add(New Point(300, 275))
            Tick(Form)
            Assert.Empty(Balls)
            Assert.DoesNotContain(Enemy, Function(Shell) Shell.X = 300)
        End Using
    End Sub

    Shared Sub EndGame(ByVal Form As Form1)
        Dim Cannon As Point = Member(Form, "MyCannon")
        Dim CannonImg As Image = Member(Form, "CannonImg")
        ' It falls 10 px onto the cannon's top left corner.
        Member(Form, "Enemy").Add(New Point(Cannon.X - CannonImg.Width, Cannon.Y - CannonImg.Height - 15))
        Tick(Form)
    End Sub

    <Fact>
    Sub AFallingShellOnTheCannonStopsTheTimerAndTheGame()
        Using Form = Start()
            EndGame(Form)
            Assert.False(Member(Form, "GameRunning"))
            Assert.False(Member(Form, "Timer1").Enabled)
        End Using
    End Sub

    <Fact>
    Sub OtherKeysDoNothingAndAfterGameOverOnlyEnterStartsANewGame()
        Using Form = Start()
            Dim Cannon As Point = Member(Form, "MyCannon")
            Press(Form, Keys.Down)
            Assert.Equal(Cannon, Member(Form, "MyCannon"))
            Assert.Equal(0, Member(Form, "FiredCount"))
            Press(Form, Keys.Space)
            SetMember(Form, "HitCount", 3)
            EndGame(Form)
            Press(Form, Keys.Space)
            Assert.False(Member(Form, "GameRunning"))
            Assert.Equal(1, Member(Form, "FiredCount"))
            Press(Form, Keys.Enter)
            Assert.True(Member(Form, "GameRunning"))
            Assert.True(Member(Form, "Timer1").Enabled)
            Assert.Equal(0, Member(Form, "FiredCount"))
            Assert.Equal(0, Member(Form, "HitCount"))
        End Using
    End Sub
End Class
