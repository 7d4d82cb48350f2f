Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.DirectX

' Form1 as Sub Main starts it: its frames, keys, mesh loading and start errors.
Public Class Form1Tests
    Implements IDisposable

    Private started As Demo

    ' Form1 with keys sent through its own KeyDown path.
    Private Class Demo
        Inherits Form1

        Sub Press(ByVal key As Keys, Optional ByVal times As Integer = 1)
            For i As Integer = 1 To times
                OnKeyDown(New KeyEventArgs(key))
            Next
        End Sub

        Function Field(ByVal name As String) As Object
            Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me)
        End Function

        ' Lets frames be presented until one is drawn wholly after this call, then holds the render
        ' thread in its next Present (it waits there for this thread), so that frame can be read.
        Sub NextFrame()
            Dim renderThread As Thread = Field("th")
            Dim target As Integer = mdx9a.device.FramesPresented + 2
            Dim limit As Date = Date.Now.AddSeconds(30)
            Do While mdx9a.device.FramesPresented < target
                Application.DoEvents()
                If Date.Now > limit Then Throw New TimeoutException("no frame presented")
            Loop
            Do While (renderThread.ThreadState And (ThreadState.WaitSleepJoin Or ThreadState.Stopped)) = 0
                Thread.Sleep(1)
            Loop
        End Sub
    End Class

    Private Sub Start()
        started = New Demo
        started.Show()
        started.NextFrame()
    End Sub

    ' Form1's render thread never ends by itself and closing the form ends the process.
    Public Sub Dispose() Implements IDisposable.Dispose
        If started Is Nothing Then Return
        DirectCast(started.Field("th"), Thread).Abort()
        started.Dispose()
    End Sub

    Private Shared Function Pixel(ByVal x As Integer, ByVal y As Integer) As Integer
        Return mdx9a.device.GetBackBuffer(0, 0, Direct3D.BackBufferType.Mono).Bitmap.GetPixel(x, y).ToArgb()
    End Function

    <Fact>
    Public Sub StartPresentsFramesWithTitleStripOverTheClear()
        Start()
        Assert.Equal(New Size(722, 544), mdx9a.device.GetBackBuffer(0, 0, Direct3D.BackBufferType.Mono).Bitmap.Size)
        Assert.Equal(Color.Black.ToArgb(), Pixel(510, 45))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(600, 300))
        Dim strip = From x In Enumerable.Range(0, 500), y In Enumerable.Range(0, 50) Select Pixel(x, y)
        Assert.Contains(Color.White.ToArgb(), strip)
    End Sub

    <Fact>
    Public Sub FrameSetsTheVertexShaderConstants()
        Start()
        Dim c() As Single = mdx9a.device.VertexShaderConstants
        ' The camera looks at the origin from (100, 100, -500): through c0-c3 the origin lands
        ' at the centre of the clip space, at its distance from the eye; through c4-c7 at that
        ' distance in front of the eye.
        Dim distance As Double = Math.Sqrt(100 ^ 2 + 100 ^ 2 + 500 ^ 2)
        Assert.Equal(0, c(3), 3)
        Assert.Equal(0, c(7), 3)
        Assert.Equal(distance, c(15), 2)
        Assert.Equal(distance, c(27), 2)
        ' The scene is drawn with the square targets' projection: x scale 1 / tan(30 degrees).
        Assert.Equal(Math.Sqrt(3), (100 * c(0) + c(3)) / (100 * c(16) + c(19)), 3)
        Assert.Equal({1.0F, -1.0F, -1.0F, 0.0F, 100.0F, 100.0F, -500.0F, 0.0F, 800.0F, 0.0F, 0.0F, 0.0F}, c.Skip(32).Take(12))
    End Sub

    <Fact>
    Public Sub RightStepsThroughTheSevenViews()
        Start()
        For press As Integer = 1 To 7
            started.Press(Keys.Right)
            started.NextFrame()
            Dim view As Integer = press Mod 7
            Assert.Equal(view, started.Field("pass"))
            ' Views 4-6 show the Sobel and merged targets, cleared white; 0-3 the blue clear.
            Assert.Equal(If(view >= 4, Color.White, Color.Blue).ToArgb(), Pixel(600, 300))
        Next
    End Sub

    <Fact>
    Public Sub ADTurnTheSceneFiveDegreesAPress()
        Start()
        Dim turn As Double = 10 * Math.PI / 180
        started.Press(Keys.D, 2)
        started.NextFrame()
        Dim world As Matrix = mdx9a.device.Transform.World
        Assert.Equal(Math.Cos(turn), world.M11, 5)
        Assert.Equal(Math.Sin(turn), world.M31, 5)
        started.Press(Keys.A, 4)
        started.NextFrame()
        Assert.Equal(-Math.Sin(turn), mdx9a.device.Transform.World.M31, 5)
    End Sub

    <Fact>
    Public Sub CreaMeshLoadsATextureForEachMaterialThatNamesOne()
        Dim folder As String = NewFolder()
        Using image As New Bitmap(4, 4)
            image.Save(Path.Combine(folder, "carta.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        File.WriteAllText(Path.Combine(folder, "due.x"), "xof 0303txt 0032
Mesh { MeshMaterialList { 2; 2; 0, 1;;
  Material { 1;1;1;1;; 0; 0;0;0;; 0;0;0;; TextureFilename { ""carta.bmp""; } }
  Material { 1;0;0;1;; 0; 0;0;0;; 0;0;0;; } } }")
        Dim ogg As mdx9a.oggX = mdx9a.creaMesh(folder + "\due.x", True, True, folder)
        Assert.Equal(1, ogg.numX)
        Assert.NotNull(ogg.tex(0))
        Assert.Null(ogg.tex(1))
        Assert.Contains(ogg.mesh.Declaration, Function(e) e.DeclarationUsage = Direct3D.DeclarationUsage.Normal)

        ogg = mdx9a.creaMesh(folder + "\due.x", False, False, folder)
        Assert.Equal({Nothing, Nothing}, ogg.tex)
        Assert.Null(ogg.mesh.Declaration)
    End Sub

    <Fact>
    Public Sub StartStopsOnAMissingFileOrAShaderWithoutMain()
        Dim data As String = mdx9a.AppPath
        Dim folder As String = NewFolder()
        For Each name As String In {"mondo.x", "vertexS.txt", "pixels.txt", "pixels2.txt", "pixels3.txt", "pixels4.txt"}
            File.Copy(Path.Combine(data, name), Path.Combine(folder, name))
        Next
        mdx9a.AppPath = folder
        Try
            Assert.IsType(Of FileNotFoundException)(StartFailure())
            File.Copy(Path.Combine(data, "pen.dds"), Path.Combine(folder, "pen.dds"))
            File.WriteAllText(Path.Combine(folder, "pixels3.txt"), File.ReadAllText(Path.Combine(data, "pixels3.txt")).Replace("Main", "Principale"))
            Assert.IsType(Of InvalidDataException)(StartFailure())
        Finally
            mdx9a.AppPath = data
        End Try
    End Sub

    ' Windows Forms hands an error in Form1_Load to Application.ThreadException.
    Private Shared Function StartFailure() As Exception
        Dim failure As Exception = Nothing
        Dim handler As ThreadExceptionEventHandler = Sub(sender, e) failure = e.Exception
        AddHandler Application.ThreadException, handler
        Using failing As New Demo
            failing.Show()
        End Using
        RemoveHandler Application.ThreadException, handler
        Return failure
    End Function

    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

End Class
