' A cannon shooting game draws every frame into an off-screen bitmap that GameBox displays. Each
' Timer1 tick clears the bitmap, moves the plane and sometimes drops a shell from it, moves the
' player's shots, draws everything, moves the shells, checks shots against shells and redraws the
' counters. Key presses move or fire the cannon while GameRunning is set; otherwise Enter restarts
' through GameStart. All state lives in shared fields, and Graph must be created in Form1_Load
' before any drawing runs.
Imports System.Media
Imports System.Threading

Public Class Form1
    ''' <summary>
    ''' The winmm PlaySound is always called with SND_FILENAME Or SND_ASYNC, so effects play without
    ''' blocking the tick, and its return value is only printed to debug output.
    ''' </summary>
    Declare Auto Function PlaySound Lib "winmm.dll" Alias "PlaySound" (ByVal lpszSoundName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
    Const SND_FILENAME As Int32 = &H20000
    Const SND_ALIAS As Int32 = &H10000
    Const SND_SYNC As Int32 = 0
    Const SND_ASYNC As Int32 = 1
    ''' <summary>
    ''' Graph draws into the bitmap made in Form1_Load; nothing appears on screen until
    ''' GameBox.Refresh.
    ''' </summary>
    Dim Graph As Graphics
    ' Both cannon images are loaded once; key presses and shots only swap between them.
    Dim IdleCannonImg As Image = Image.FromFile("大炮.png")
    Dim FiringCannonImg As Image = Image.FromFile("大炮发射.png")
    Dim CannonImg As Image = IdleCannonImg
    Dim BallImg As Image = Image.FromFile("炮弹.png")
    Dim PlaneImg As Image = Image.FromFile("飞机.png")
    Dim EnemyImg As Image = Image.FromFile("敌人炮弹.png")
    Dim KeyFont As New Drawing.Font("宋体", 12)
    Dim InfoFont As New Drawing.Font("微软雅黑", 20)
    ''' <summary>
    ''' MyCannon marks the cannon's bottom-right corner, so drawing, erasing and hit tests all
    ''' subtract the image size from it.
    ''' </summary>
    Dim MyCannon As New Point
    Dim MyPlane As New Point
    Dim SoundT As New Thread(AddressOf PlayBGSound)
    ''' <summary>
    ''' Points in ListBall and Enemy are top-left corners; shots move up and shells move down by 10
    ''' each tick.
    ''' </summary>
    Dim ListBall As New List(Of Point)
    Dim Enemy As New List(Of Point)
    Dim Rand As New Random
    Dim GameRunning As Boolean
    Dim FiredCount As Integer
    Dim HitCount As Integer


    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If GameRunning Then
            ' The idle image undoes the firing image that Fired swaps in.
            CannonImg = IdleCannonImg
            DeleteCannon()
            ' This text is drawn into the bitmap and disappears at the next tick's Clear.
            Graph.DrawString("按下了" + e.KeyCode.ToString, KeyFont, Brushes.Black, 0, 0)
            Select Case e.KeyCode
                Case Keys.Space, Keys.Up
                    Fired()
                Case Keys.Left
                    ' The cannon's X never drops below CannonImg.Width, which keeps its left edge
                    ' inside the box: with width 50 and X 55, 55-50-10 is negative, so X snaps to
                    ' 50.
                    If MyCannon.X - CannonImg.Width - 10 > 0 Then
                        MyCannon.X -= 10
                    Else
                        MyCannon.X = CannonImg.Width
                    End If
                Case Keys.Right
                    ' Only the position before the step is checked, so X can end up to 9 pixels
                    ' past GameBox.Width.
                    If MyCannon.X < GameBox.Width Then
                        MyCannon.X += 10
                    End If
                Case Else
                    Beep()
            End Select
            DrawCannon()
        Else
            Select Case e.KeyCode
                Case Keys.Enter
                    GameStart()
                Case Else
                    Beep()
            End Select
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Bit As New Bitmap(GameBox.Width, GameBox.Height)
        Graph = Graphics.FromImage(Bit)
        GameBox.Image = Bit
        Graph.Clear(Color.White)
        SoundT.Start()
        GameStart()
    End Sub

    Public Sub PlayBGSound()
        Dim Player As New SoundPlayer("background_music.wav")
        Player.PlayLooping()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Graph.Clear(Color.White)
        MovePlane()
        DrawPlane()
        RandomEnemy()
        MoveBall()
        DrawBall()
        DrawCannon()
        DrawEnemy()
        MoveEnemy()
        CheckBallEnemy()
        DrawInfo()
        GameBox.Refresh()
    End Sub
    Sub DrawInfo()
        Graph.DrawString("击中 " + HitCount.ToString + " 次", InfoFont, Brushes.Black, 0, 0)
        Graph.DrawString("发射 " + FiredCount.ToString + " 次", InfoFont, Brushes.Black, 0, 25)
    End Sub

    Sub CheckBallEnemy()
        ' A hit moves both points far off-screen instead of removing them, so the indices stay
        ' valid during the loops; the RemoveAll calls after the loops drop them.
        For Index As Integer = 0 To ListBall.Count - 1
            For Index2 As Integer = 0 To Enemy.Count - 1
                Dim Ball As Point = ListBall(Index)
                Dim TheEnemy As Point = Enemy(Index2)
                If IsCoincide(New Rectangle(Ball, BallImg.Size), New Rectangle(TheEnemy, EnemyImg.Size)) Then
                    Ball.Y = Integer.MinValue
                    TheEnemy.Y = Integer.MaxValue
                End If
                ListBall(Index) = Ball
                Enemy(Index2) = TheEnemy
            Next
        Next
        Enemy.RemoveAll(Function(Ball As Point) Ball.Y > GameBox.Height)
        ListBall.RemoveAll(Function(Ball As Point) Ball.Y + BallImg.Height < 0)
    End Sub

    Sub RandomEnemy()
        ' Rand.Next(0, n) returns 0 with chance 1/n, where n shrinks as hits grow: 0 hits gives 1
        ' in 100 per tick, and 40 hits gives 1 in 80.
        If Rand.Next(0, 100 - Math.Min(HitCount / 2, 99)) <> 0 Then Exit Sub
        Debug.Print(PlaySound("balloon_pop.wav", 0, SND_FILENAME Or SND_ASYNC))
        Dim Ball As New Point
        ' The shell is centred horizontally under the plane.
        Ball.X = MyPlane.X + PlaneImg.Width / 2 - EnemyImg.Width / 2
        Ball.Y = MyPlane.Y
        Enemy.Add(Ball)
    End Sub

    Sub MovePlane()
        MyPlane.X -= 10
        ' Once the plane is fully off the left edge, it wraps back to the right edge.
        If MyPlane.X + PlaneImg.Width < 0 Then MyPlane.X = GameBox.Width
    End Sub

    Sub MoveBall()
        For Index As Integer = 0 To ListBall.Count - 1
            Dim Ball As Point = ListBall(Index)
            Ball.Y -= 10
            ' A shot that reaches the plane is pushed off the top and counts as a hit.
            If IsCoincide(New Rectangle(Ball, BallImg.Size), New Rectangle(MyPlane, PlaneImg.Size)) Then
                Ball.Y = Integer.MinValue
                FiredPlane()
            End If
            ListBall(Index) = Ball
        Next
        ListBall.RemoveAll(Function(Ball As Point) Ball.Y + BallImg.Height < 0)
    End Sub

    Sub MoveEnemy()
        For Index As Integer = 0 To Enemy.Count - 1
            Dim TheEnemy As Point = Enemy(Index)
            TheEnemy.Y += 10
            ' The cannon's rectangle is rebuilt from its bottom-right corner, just as DrawCannon
            ' places it.
            If IsCoincide(New Rectangle(TheEnemy, EnemyImg.Size), New Rectangle(New Point(MyCannon.X - CannonImg.Width, MyCannon.Y - CannonImg.Height), CannonImg.Size)) Then
                TheEnemy.Y = Integer.MaxValue
                GameOver()
            End If
            Enemy(Index) = TheEnemy
        Next
        Enemy.RemoveAll(Function(Ball As Point) Ball.Y > GameBox.Height)
    End Sub

    Function IsCoincide(ByVal R1 As Rectangle, ByVal R2 As Rectangle) As Boolean
        ' Rectangles that only share an edge are not counted as overlapping.
        If R1.Left >= R2.Right OrElse R1.Right <= R2.Left OrElse R1.Top >= R2.Bottom OrElse R1.Bottom <= R2.Top Then
            Return False
        End If
        Return True
    End Function

    Sub GameStart()
        ListBall.Clear()
        Enemy.Clear()
        FiredCount = 0
        HitCount = 0
        ' The cannon starts flush with the left edge, and its bottom sits on the box's bottom.
        MyCannon.X = CannonImg.Width
        MyCannon.Y = GameBox.Height
        MyPlane.X = 0
        MyPlane.Y = 0
        GameRunning = True
        Timer1.Enabled = True
    End Sub
    Sub GameOver()
        GameRunning = False
        Timer1.Enabled = False
        Debug.Print(PlaySound("ball_bounce.wav", 0, SND_FILENAME Or SND_ASYNC))
        Graph.DrawString("游戏结束!", InfoFont, Brushes.Black, 25, 0)
        GameBox.Refresh()
    End Sub
    Sub FiredPlane()
        Debug.Print(PlaySound("ball_bounce.wav", 0, SND_FILENAME Or SND_ASYNC))
        MyPlane.X = GameBox.Width
        ' The plane comes back at the right edge, at a random height from 0 up to just below 370
        ' minus its height.
        MyPlane.Y = Rand.Next(0, 370 - PlaneImg.Height)
        HitCount += 1
    End Sub

    Sub Fired()
        Debug.Print(PlaySound("balloon_pop.wav", 0, SND_FILENAME Or SND_ASYNC))
        Dim Ball As New Point
        ' The shot starts centred over the cannon, with its top level with the cannon's top.
        Ball.X = MyCannon.X - CannonImg.Width / 2 - BallImg.Width / 2
        Ball.Y = MyCannon.Y - CannonImg.Height
        ListBall.Add(Ball)
        ' The firing image stays until the next key press swaps it back.
        CannonImg = FiringCannonImg
        FiredCount += 1
    End Sub

    Sub DrawBall()
        For Each Ball As Point In ListBall
            Graph.DrawImage(BallImg, Ball)
        Next
    End Sub
    Sub DrawEnemy()
        For Each TheEnemy As Point In Enemy
            Graph.DrawImage(EnemyImg, TheEnemy)
        Next
    End Sub

    Sub DrawPlane()
        Graph.DrawImage(PlaneImg, MyPlane)
    End Sub

    Sub DeleteCannon()
        Using GP As New Drawing2D.GraphicsPath
            ' This rectangle matches DrawCannon's position, so filling it white erases the old
            ' cannon before a key press moves it.
            Dim Rec As New Rectangle(MyCannon.X - CannonImg.Width, MyCannon.Y - CannonImg.Height - 1, CannonImg.Width, CannonImg.Height)
            Graph.DrawRectangle(Pens.White, Rec)
            GP.AddRectangle(Rec)
            Graph.FillPath(Brushes.White, GP)
        End Using
    End Sub

    Sub DrawCannon()
        Graph.DrawImage(CannonImg, New Point(MyCannon.X - CannonImg.Width, MyCannon.Y - CannonImg.Height - 1))
    End Sub
End Class
