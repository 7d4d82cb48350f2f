' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D), with only the members that OutLine
' calls. The device keeps the state set on it, so results can be read back, and draws with GDI+
' what needs no shader: clears, textured quads without a pixel shader, sprites and text. It runs
' no shaders and rasterises no meshes; loaders read their files but compile nothing.
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware
        Reference
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = 32
        HardwareVertexProcessing = 64
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum PresentInterval
        One
        Immediate
    End Enum

    Public Enum Format
        Unknown
        A8R8G8B8
        X8R8G8B8
        R5G6B5
    End Enum

    Public Enum DepthFormat
        D16
    End Enum

    Public Enum Usage
        None
        RenderTarget
    End Enum

    Public Enum Pool
        [Default]
        Managed
    End Enum

    Public Enum BackBufferType
        Mono
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum PrimitiveType
        TriangleList
    End Enum

    Public Enum TextureFilter
        Point
        Linear
    End Enum

    <Flags()> Public Enum VertexFormats
        Transformed = 4
        Texture1 = &H100
    End Enum

    Public Enum SpriteFlags
        None
    End Enum

    <Flags()> Public Enum DrawTextFormat
        WordBreak = 16
    End Enum

    Public Enum MeshFlags
        Managed
    End Enum

    Public Enum DeclarationType
        Float2
        Float3
        Unused
    End Enum

    Public Enum DeclarationMethod
        [Default]
    End Enum

    Public Enum DeclarationUsage
        Position
        Normal
        TextureCoordinate
    End Enum

    ' The stand-in reports a device with pixel shader 2.0 and 4 simultaneous render targets.
    Public Class Caps
        Public ReadOnly PixelShaderVersion As New Version(2, 0)
        Public ReadOnly NumberSimultaneousRts As Integer = 4
    End Class

    Public NotInheritable Class Manager
        Public Shared Function GetDeviceCaps(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Caps
            ' Returns the same fixed caps whatever the adapter and device type, where Direct3D
            ' reports what that adapter's driver can do.
            Return New Caps
        End Function
    End Class

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public BackBufferWidth As Integer
        Public BackBufferHeight As Integer
        Public BackBufferFormat As Format
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
        Public PresentationInterval As PresentInterval
    End Class

    Public Structure Viewport
        Public Width As Integer
        Public Height As Integer
        Public MaxZ As Single
    End Structure

    Public Class Transforms
        Public World As Matrix
        Public View As Matrix
        Public Projection As Matrix
    End Class

    Public Class TextureStage
        Public TextureCoordinateIndex As Integer
    End Class

    Public Class Sampler
        Public MinFilter As TextureFilter
        Public MagFilter As TextureFilter
    End Class

    Public Class Device
        Public ReadOnly Transform As New Transforms
        Public Viewport As Viewport
        Public VertexDeclaration As VertexDeclaration
        Public VertexShader As VertexShader
        Public PixelShader As PixelShader
        Public VertexFormat As VertexFormats
        ' Four singles a register, as SetVertexShaderConstant set them.
        Public ReadOnly VertexShaderConstants(4 * 256 - 1) As Single
        Public FramesPresented As Integer
        Public ReadOnly TextureState(7) As TextureStage
        Public ReadOnly SamplerState(7) As Sampler

        Private ReadOnly window As Control
        Private ReadOnly backBuffer As Surface
        Private ReadOnly targets(3) As Surface
        Private ReadOnly textures(7) As BaseTexture

        ' A presentation size of 0 in a window takes the window's client size.
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindowHandle As IntPtr, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters As PresentParameters)
            window = Control.FromHandle(renderWindowHandle)
            Dim width As Integer = presentationParameters.BackBufferWidth
            Dim height As Integer = presentationParameters.BackBufferHeight
            If presentationParameters.Windowed AndAlso width = 0 Then width = window.ClientSize.Width
            If presentationParameters.Windowed AndAlso height = 0 Then height = window.ClientSize.Height
            ' The adapter, device type, creation flags, back-buffer format and depth format are
            ' ignored, and the buffer is always a GDI+ bitmap; Direct3D builds the device from
            ' them and throws when it cannot.
            backBuffer = New Surface(New Bitmap(width, height))
            targets(0) = backBuffer
            Viewport = New Viewport With {.Width = width, .Height = height, .MaxZ = 1}
            For i As Integer = 0 To 7
                TextureState(i) = New TextureStage
                SamplerState(i) = New Sampler
            Next
        End Sub

        Public Function GetBackBuffer(ByVal swapChain As Integer, ByVal backBufferIndex As Integer, ByVal type As BackBufferType) As Surface
            Return backBuffer
        End Function

        Public Sub SetRenderTarget(ByVal renderTargetIndex As Integer, ByVal renderTarget As Surface)
            targets(renderTargetIndex) = renderTarget
        End Sub

        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As BaseTexture)
            textures(stage) = texture
        End Sub

        Public Sub SetVertexShaderConstant(ByVal startRegister As Integer, ByVal constantData() As Matrix)
            For i As Integer = 0 To constantData.Length - 1
                With constantData(i)
                    SetVertexShaderConstant(startRegister + 4 * i, New Single() {.M11, .M12, .M13, .M14, .M21, .M22, .M23, .M24, .M31, .M32, .M33, .M34, .M41, .M42, .M43, .M44})
                End With
            Next
        End Sub

        Public Sub SetVertexShaderConstant(ByVal startRegister As Integer, ByVal constantData() As Single)
            constantData.CopyTo(VertexShaderConstants, 4 * startRegister)
        End Sub

        ' Fills the bound targets, within the viewport, with the colour; the stand-in keeps no depth.
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) = 0 Then Return
            For Each target As Surface In targets
                If target IsNot Nothing Then
                    Using g As Graphics = Graphics.FromImage(target.Bitmap), brush As New SolidBrush(color)
                        g.FillRectangle(brush, ViewportRectangle())
                    End Using
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empty, so scenes are never checked: Direct3D fails a BeginScene inside a scene and an
        ''' EndScene outside one.
        ''' </summary>
        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        ' Without a pixel shader the stage-0 texture is drawn stretched over the primitives' bounding
        ' box on target 0; with one, nothing is drawn, since the stand-in runs no shaders.
        Public Sub DrawUserPrimitives(ByVal primitiveType As PrimitiveType, ByVal primitiveCount As Integer, ByVal vertexStreamZeroData As Object)
            Dim texture As Texture = TryCast(textures(0), Texture)
            If PixelShader IsNot Nothing OrElse texture Is Nothing Then Return
            Dim vertices As IEnumerable(Of CustomVertex.TransformedTextured) = CType(vertexStreamZeroData, CustomVertex.TransformedTextured()).Take(3 * primitiveCount)
            Dim box As RectangleF = RectangleF.FromLTRB(vertices.Min(Function(v) v.X), vertices.Min(Function(v) v.Y), vertices.Max(Function(v) v.X), vertices.Max(Function(v) v.Y))
            Using g As Graphics = TargetGraphics()
                g.SetClip(ViewportRectangle())
                g.DrawImage(texture.GetSurfaceLevel(0).Bitmap, box)
            End Using
        End Sub

        ' Paints the back buffer onto the device's window, on the window's own thread.
        Public Sub Present()
            window.Invoke(New MethodInvoker(AddressOf PaintWindow))
            FramesPresented += 1
        End Sub

        Private Sub PaintWindow()
            Using g As Graphics = window.CreateGraphics()
                g.DrawImageUnscaled(backBuffer.Bitmap, 0, 0)
            End Using
        End Sub

        Friend Function TargetGraphics() As Graphics
            Return Graphics.FromImage(targets(0).Bitmap)
        End Function

        Private Function ViewportRectangle() As Rectangle
            Return New Rectangle(0, 0, Viewport.Width, Viewport.Height)
        End Function
    End Class

    Public Class Surface
        Public ReadOnly Bitmap As Bitmap

        Friend Sub New(ByVal image As Bitmap)
            Bitmap = image
        End Sub
    End Class

    Public MustInherit Class BaseTexture
    End Class

    Public Class Texture
        Inherits BaseTexture
        Private ReadOnly level0 As Surface

        Public Sub New(ByVal device As Device, ByVal width As Integer, ByVal height As Integer, ByVal numLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool)
            level0 = New Surface(New Bitmap(width, height))
        End Sub

        Public Sub New(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool)
            level0 = New Surface(New Bitmap(image))
        End Sub

        Public Function GetSurfaceLevel(ByVal level As Integer) As Surface
            ' Any level number gives the single level-0 surface, while a Direct3D texture has a
            ' surface for each mip level.
            Return level0
        End Function
    End Class

    Public Class VolumeTexture
        Inherits BaseTexture
    End Class

    Public NotInheritable Class TextureLoader
        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String) As Texture
            Using stream As FileStream = File.OpenRead(srcFile), image As New Bitmap(stream)
                Return New Texture(device, image, Usage.None, Pool.Managed)
            End Using
        End Function

        Public Shared Function FromVolumeFile(ByVal device As Device, ByVal srcFile As String) As VolumeTexture
            ' The bytes are read so that a missing file still throws, but nothing is parsed into
            ' the returned texture.
            File.ReadAllBytes(srcFile)
            Return New VolumeTexture
        End Function
    End Class

    Public NotInheritable Class CustomVertex
        Public Structure TransformedTextured
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Texture1
            Public X As Single
            Public Y As Single
            Public Z As Single
            Public Rhw As Single
            Public Tu As Single
            Public Tv As Single
        End Structure
    End Class

    Public Structure VertexElement
        Public Shared ReadOnly VertexDeclarationEnd As New VertexElement(255, 0, DeclarationType.Unused, DeclarationMethod.Default, DeclarationUsage.Position, 0)
        Public ReadOnly DeclarationUsage As DeclarationUsage

        Public Sub New(ByVal stream As Short, ByVal offset As Short, ByVal declType As DeclarationType, ByVal declMethod As DeclarationMethod, ByVal declUsage As DeclarationUsage, ByVal usageIndex As Byte)
            ' Only the usage is kept; the stream, offset, type, method and usage index are
            ' dropped.
            DeclarationUsage = declUsage
        End Sub
    End Structure

    Public Class VertexDeclaration
        Public Sub New(ByVal device As Device, ByVal elements() As VertexElement)
        End Sub
    End Class

    Public NotInheritable Class ShaderLoader
        ' Reads the HLSL file and fails when it lacks the entry point; nothing is compiled.
        Public Shared Function CompileShaderFromFile(ByVal sourceFile As String, ByVal functionName As String, ByVal profile As String) As Stream
            Dim source As String = File.ReadAllText(sourceFile)
            If Not Regex.IsMatch(source, "\b" + Regex.Escape(functionName) + "\s*\(") Then
                Throw New InvalidDataException(sourceFile + ": entry point " + functionName + " not found")
            End If
            Return New MemoryStream(System.Text.Encoding.UTF8.GetBytes(source))
        End Function
    End Class

    Public Class VertexShader
        Public Sub New(ByVal device As Device, ByVal functionStream As Stream)
        End Sub
    End Class

    Public Class PixelShader
        Public Sub New(ByVal device As Device, ByVal functionStream As Stream)
        End Sub
    End Class

    Public Structure ExtendedMaterial
        Public TextureFilename As String
    End Structure

    Public Class Mesh
        ' The vertex layout the mesh was given by Clone; Nothing as loaded.
        Public ReadOnly Declaration() As VertexElement

        Private Sub New(ByVal layout() As VertexElement)
            Declaration = layout
        End Sub

        ' Reads the text .x file: one material for each Material block, with its TextureFilename.
        Public Shared Function FromFile(ByVal filename As String, ByVal options As MeshFlags, ByVal device As Device, ByRef materials() As ExtendedMaterial) As Mesh
            Dim text As String = File.ReadAllText(filename)
            Dim blocks As MatchCollection = Regex.Matches(text, "\bMaterial\b[^{;]*\{")
            ReDim materials(blocks.Count - 1)
            For i As Integer = 0 To blocks.Count - 1
                Dim blockEnd As Integer = If(i + 1 < blocks.Count, blocks(i + 1).Index, text.Length)
                Dim name As Match = Regex.Match(text.Substring(blocks(i).Index, blockEnd - blocks(i).Index), "TextureFilename\s*\{\s*""([^""]*)""")
                If name.Success Then materials(i).TextureFilename = name.Groups(1).Value
            Next
            ' The returned mesh has no vertices or faces, unlike D3DX, which builds the geometry
            ' from the file.
            Return New Mesh(Nothing)
        End Function

        Public Function Clone(ByVal options As MeshFlags, ByVal declaration() As VertexElement, ByVal device As Device) As Mesh
            ' Only the new layout is kept; D3DX also copies the vertex data into it.
            Return New Mesh(declaration)
        End Function

        ' Draws nothing: the stand-in has no rasteriser.
        Public Sub DrawSubset(ByVal attributeID As Integer)
        End Sub
    End Class

    Public Class Sprite
        Private ReadOnly device As Device

        Public Sub New(ByVal device As Device)
            Me.device = device
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
        End Sub

        ' Copies the source rectangle of the texture to the position, on target 0.
        Public Sub Draw(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Color)
            Using g As Graphics = device.TargetGraphics()
                ' The colour is ignored and the texture is drawn at once, whereas a Direct3D
                ' sprite tints the texture by the colour and batches its draws until End.
                g.DrawImage(srcTexture.GetSurfaceLevel(0).Bitmap, New Rectangle(CInt(position.X - center.X), CInt(position.Y - center.Y), srcRectangle.Width, srcRectangle.Height), srcRectangle, GraphicsUnit.Pixel)
            End Using
        End Sub

        Public Sub [End]()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly device As Device
        Private ReadOnly gdiFont As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            Me.device = device
            gdiFont = font
        End Sub

        ' Draws the text with GDI+ in the rectangle on target 0, wrapping at word breaks.
        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color)
            Using g As Graphics = device.TargetGraphics(), brush As New SolidBrush(color)
                ' The format flags and the sprite are ignored; GDI+ wraps the text inside the
                ' rectangle anyway.
                g.DrawString(text, gdiFont, brush, rect)
            End Using
        End Sub
    End Class

End Namespace
