#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

#End Region

Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Variabili m3d"
    'surfaces e texture sulle quali si renderizza
    Dim t1 As Texture
    Dim t2 As Texture
    Dim t3 As Texture
    Dim t4 As Texture
    Dim t5 As Texture
    Dim t6 As Texture

    'relative surface
    Dim s1 As Surface
    Dim s2 As Surface
    Dim s3 As Surface
    Dim s4 As Surface
    Dim s5 As Surface
    Dim s6 As Surface

    Dim backBuf As Surface '=unico buffer che ci servirà per renderizzare su schermo

    ''' <summary>
    ''' Each array holds six pre-transformed vertices, which is two triangles for a TriangleList
    ''' with 2 primitives.
    ''' </summary>
    Dim vertici(5) As CustomVertex.TransformedTextured
    Dim vertici2(5) As CustomVertex.TransformedTextured
    'thread
    Dim th As New System.Threading.Thread(AddressOf mainLoop)

    'mesh x
    Dim m As mdx9a.oggX

    'shaders
    Dim vShad As VertexShader
    Dim pShad1 As PixelShader
    Dim pShad2 As PixelShader
    Dim pShad3 As PixelShader
    Dim pShad4 As PixelShader
    Dim vDecla As VertexDeclaration

    Dim texV As VolumeTexture 'volume texture con il decal
    Dim pass As Integer 'fase corrente dello shading

    'matrici varie
    Dim matrice As Matrix

    'viewport
    Dim vp As Viewport

    'font
    'stampa scritte a schermo
    Dim testo As Microsoft.DirectX.Direct3D.Font
    Dim spazioB As Texture 'sfondo della scritta in alto
    Dim angolo As Integer
#End Region

#Region " Costruttore "

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

    End Sub

#End Region

#Region " SubMain "

    '// The main entry point for the application.
    '\\ Codice d'accesso per la procedura principale 
    <STAThread()> Shared Sub Main()
        Application.Run(New Form1())
    End Sub

#End Region

#Region " Initialize Graphics "

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'inizializza la grafica e il thread
        'verifico il tipo di schermo. presento una messaggio 

        'verifico l'hardware e creo lo schermo di conseguenza
        Dim capDevice As Caps = Manager.GetDeviceCaps(0, DeviceType.Hardware)

        ' The G-buffer pass writes colour, depth and normals at once, so it needs three
        ' simultaneous render targets; the shaders are compiled as vs_2_0 and ps_2_0, which is why
        ' pixel shader version 2 is the threshold.
        If capDevice.PixelShaderVersion.Major >= 2 And capDevice.NumberSimultaneousRts >= 3 Then
            mdx9a.creaSchermo(0, 0, 0, Me.Handle, True, False, 0, True)
        Else
            MsgBox("il demo partirà in emulazione e sarà molto lento")
            mdx9a.creaSchermo(0, 0, 0, Me.Handle, True, False, 0, False)
        End If

        mdx9a.iniziatutto()

        'crea le texture e le altre risorse
        creaGrafica()

        ' The render thread starts only after creaGrafica, because mainLoop uses every resource
        ' that method creates.
        th.Start()

    End Sub
#End Region
    'le risorse necessarie alla grafica
    Sub creaGrafica()

        'le texture
        'texture su cui faremo render stiamo usando A8R8G8B8

        t1 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)
        t2 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)
        t3 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)
        t4 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)
        t5 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)
        t6 = New Texture(mdx9a.device, 512, 512, 1, Usage.RenderTarget, Format.A8R8G8B8, Pool.Default)


        'recupera le surfaces
        s1 = t1.GetSurfaceLevel(0)
        s2 = t2.GetSurfaceLevel(0)
        s3 = t3.GetSurfaceLevel(0)
        s4 = t4.GetSurfaceLevel(0)
        s5 = t5.GetSurfaceLevel(0)
        s6 = t6.GetSurfaceLevel(0)

        'backBuf e' la superficie sullo schermo, sara' piu' comodo poterla maneggiare con un nome diverso 
        backBuf = mdx9a.device.GetBackBuffer(0, 0, BackBufferType.Mono)
#Region "dati sul full screen"

        'full screen

        'Dimensions of Render Texture
        Dim width, height As Integer
        With mdx9a.device.Viewport
            width = .Width
            height = .Height
        End With

        ' These two triangles are (0,1,2) and (3,4,5), and together they cover the viewport read
        ' above. For example, with a 722 x 544 viewport, vertex 4 lands at (722, 544) with uv (1,
        ' 1).
        vertici(0).X = 0.0F
        vertici(0).Y = 0.0F
        vertici(0).Z = 0.0F
        vertici(0).Rhw = 1

        vertici(0).Tu = 0.0F
        vertici(0).Tv = 0.0F
        '/
        vertici(2).X = 0.0F
        vertici(2).Y = height
        vertici(2).Z = 0.0F
        vertici(2).Rhw = 1

        vertici(2).Tu = 0.0F
        vertici(2).Tv = 1.0F
        '/
        vertici(1).X = width
        vertici(1).Y = 0.0F
        vertici(1).Z = 0.0F
        vertici(1).Rhw = 1

        vertici(1).Tu = 1.0F
        vertici(1).Tv = 0.0F
        '/
        vertici(3).X = width
        vertici(3).Y = 0.0F
        vertici(3).Z = 0.0F
        vertici(3).Rhw = 1

        vertici(3).Tu = 1.0F
        vertici(3).Tv = 0.0F
        '/
        vertici(5).X = 0.0F
        vertici(5).Y = height
        vertici(5).Z = 0.0F
        vertici(5).Rhw = 1

        vertici(5).Tu = 0.0F
        vertici(5).Tv = 1.0F
        '/
        vertici(4).X = width
        vertici(4).Y = height
        vertici(4).Z = 0.0F
        vertici(4).Rhw = 1

        vertici(4).Tu = 1.0F
        vertici(4).Tv = 1.0F
#End Region

#Region "dati sul filtro 3 x3 sobel"
        'dati per la quad coinvolta nel filtraggio
        vertici2(0).X = 0.0F
        vertici2(0).Y = 0.0F
        vertici2(0).Z = 0.0F
        vertici2(0).Rhw = 1

        vertici2(0).Tu = 0.0F
        vertici2(0).Tv = 0.0F
        '/
        vertici2(2).X = 0.0F
        vertici2(2).Y = 512
        vertici2(2).Z = 0.0F
        vertici2(2).Rhw = 1

        vertici2(2).Tu = 0.0F
        vertici2(2).Tv = 1.0F
        '/
        vertici2(1).X = 512
        vertici2(1).Y = 0.0F
        vertici2(1).Z = 0.0F
        vertici2(1).Rhw = 1

        vertici2(1).Tu = 1.0F
        vertici2(1).Tv = 0.0F
        '/
        vertici2(3).X = 512
        vertici2(3).Y = 0.0F
        vertici2(3).Z = 0.0F
        vertici2(3).Rhw = 1

        vertici2(3).Tu = 1.0F
        vertici2(3).Tv = 0.0F
        '/
        vertici2(5).X = 0.0F
        vertici2(5).Y = 512
        vertici2(5).Z = 0.0F
        vertici2(5).Rhw = 1

        vertici2(5).Tu = 0.0F
        vertici2(5).Tv = 1.0F
        '/
        vertici2(4).X = 512
        vertici2(4).Y = 512
        vertici2(4).Z = 0.0F
        vertici2(4).Rhw = 1

        vertici2(4).Tu = 1.0F
        vertici2(4).Tv = 1.0F
#End Region

        'carica l'objectX che contiene tutte le mesh (caricali prima DDS, BMP o TGA
        m = mdx9a.creaMesh(mdx9a.AppPath + "\mondo.x", True, True, mdx9a.AppPath)

        'setta le solite trasformazioni
        With mdx9a.device.Transform
            .View = Matrix.LookAtLH(New Vector3(100, 100, -500), New Vector3(0, 0, 0), New Vector3(0, 1, 0))
        End With

        vDecla = mdx9a.standardVertexD
        vShad = mdx9a.CompilaVertexShader(mdx9a.AppPath + "\vertexS.txt", "Main", "vs_2_0")
        pShad1 = mdx9a.CompilaPixelShader(mdx9a.AppPath + "\pixels.txt", "Main", "ps_2_0")
        pShad2 = mdx9a.CompilaPixelShader(mdx9a.AppPath + "\pixels2.txt", "Main", "ps_2_0")
        pShad3 = mdx9a.CompilaPixelShader(mdx9a.AppPath + "\pixels3.txt", "Main", "ps_2_0")
        pShad4 = mdx9a.CompilaPixelShader(mdx9a.AppPath + "\pixels4.txt", "Main", "ps_2_0")


        'volume texture pen.dds

        texV = TextureLoader.FromVolumeFile(mdx9a.device, mdx9a.AppPath + "\pen.dds")

        'ora facciamo l'override della configurazione del texture stage 1 che ora diventa la texture di colore
        mdx9a.device.TextureState(1).TextureCoordinateIndex = 0

        'font
        testo = mdx9a.creaFont(New System.Drawing.Font("Arial", 12, Drawing.FontStyle.Bold))
        Dim bmp As New Bitmap(512, 256, PixelFormat.Format24bppRgb)

        ' A managed-pool texture is used here, while the render targets must use Pool.Default
        ' because they carry Usage.RenderTarget.
        spazioB = New Texture(mdx9a.device, bmp, 0, Pool.Managed)
    End Sub

    Sub mainLoop()
        'render con passi diversi, il tasto freccia destra passa da un rendering all'altro
        'così sarà piu' facile esaminare le varie fasi

        Dim oldVp As Viewport = mdx9a.device.Viewport

        ' X, Y and MinZ keep their default of zero; the size must match the 512 render targets and
        ' vertici2.
        With vp
            .Width = 512
            .Height = 512
            .MaxZ = 1.0
        End With

        'esegui loop di rendering continuato 
        While True
            'stage1

            'render della scena 3d normale
            mdx9a.device.Transform.Projection = Matrix.PerspectiveFovLH(Math.PI / 3, 1.0F, 1.0F, 10000.0F)

            'render scena 3d corrente nei 3 mrt: colore in T1, depth in T2, normal in T3
            standardR()

            'stage2 : effetto outline
            'applica sobel su depth ,salva su T4
            sobelDepth()

            'applica sobel su normal salva su T5
            sobelNormal()

            'applica blur/tap di dimensione 5 per rendere fumetto la scena, in T6, finale
            blurTap()

            'sono finiti i passaggi, ora ho T6 come risultato del processing di preproduzione
            'ora il BackBuffer resettiamo le impostazioni del device 
            mdx9a.device.SetRenderTarget(0, backBuf)
            ' Targets 1 and 2 are still s2 and s3 from the last pass; unbinding them keeps the
            ' on-screen draw from also writing into those surfaces.
            mdx9a.device.SetRenderTarget(1, Nothing)
            mdx9a.device.SetRenderTarget(2, Nothing)
            mdx9a.device.VertexDeclaration = Nothing
            mdx9a.device.VertexShader = Nothing
            mdx9a.device.PixelShader = Nothing
            ' This restores the back-buffer viewport saved before the loop, since vp only covers
            ' 512 x 512.
            mdx9a.device.Viewport = oldVp

            ' 4 / 3 is floating-point division in VB, about 1.333; this projection is for the back
            ' buffer, not the square targets.
            mdx9a.device.Transform.Projection = Matrix.PerspectiveFovLH(Math.PI / 3, 4 / 3, 1, 10000)

            mdx9a.device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Blue, 1.0F, 0)
            mdx9a.device.BeginScene()


            Select Case pass
                Case 0 'le 3D mesh con comportamento normale, ma nello shader applichiamo un effetto fumetto
                    mdx9a.device.PixelShader = pShad4
                    ' Sampler 0 is switched to point filtering only for this draw and set back to
                    ' linear below, because the other passes expect linear.
                    mdx9a.device.SamplerState(0).MagFilter = TextureFilter.Point
                    mdx9a.device.SamplerState(0).MinFilter = TextureFilter.Point

                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(1, t1)
                    mdx9a.device.SetTexture(0, texV)
                    mdx9a.device.SetTexture(2, t6)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)

                    ' Stages 1 and 2 are cleared so t1 and t6 are no longer bound as inputs when
                    ' the next frame renders into them.
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                    mdx9a.device.SamplerState(0).MagFilter = TextureFilter.Linear
                    mdx9a.device.SamplerState(0).MinFilter = TextureFilter.Linear
                Case 1
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t1)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                Case 2
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t2)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                Case 3
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t3)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                Case 4
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t4)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                Case 5
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t5)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
                Case 6
                    mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
                    mdx9a.device.SetTexture(0, t6)
                    mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici)
                    mdx9a.device.SetTexture(1, Nothing)
                    mdx9a.device.SetTexture(2, Nothing)
            End Select

            mdx9a.device.VertexDeclaration = Nothing
            mdx9a.device.VertexShader = Nothing
            mdx9a.device.PixelShader = Nothing

            'titolo
            mdx9a.sprite.Begin(SpriteFlags.None)
            ' The source rectangle takes only the top 50 of the bitmap's 256 rows, as a strip
            ' behind the title text.
            mdx9a.sprite.Draw(spazioB, New Rectangle(0, 0, 512, 50), New Vector3(), New Vector3(), Color.White)
            mdx9a.sprite.End()


            'testo
            Select Case pass
                Case 0
                    testo.DrawText(Nothing, "Ink & Pen. Premi A e D per ruotare la scena, destra per vedere le fasi di realizzazione", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 1
                    testo.DrawText(Nothing, "1) Rendering normale", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 2
                    testo.DrawText(Nothing, "2)Depth Space", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 3
                    testo.DrawText(Nothing, "3)Normal Space", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 4
                    testo.DrawText(Nothing, "4)Filtro Sobel applicato al depth space", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 5
                    testo.DrawText(Nothing, "5)Filtro Sobel applicato al normal space", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
                Case 6
                    testo.DrawText(Nothing, "6)Fusione dei 2 Sobel e filtro Tap5", New Rectangle(0, 0, 500, 500), DrawTextFormat.WordBreak, Color.White)
            End Select


            mdx9a.device.EndScene()
            mdx9a.device.Present()

        End While
    End Sub
    Sub standardR()
        mdx9a.device.SetRenderTarget(0, s1)
        mdx9a.device.SetRenderTarget(1, s2)
        ' Colour goes to s1, depth to s2 and normals to s3 in one draw; the later passes read them
        ' back through t1, t2 and t3.
        mdx9a.device.SetRenderTarget(2, s3)
        mdx9a.device.VertexDeclaration = vDecla
        mdx9a.device.VertexShader = vShad
        mdx9a.device.PixelShader = pShad1
        mdx9a.device.Viewport = vp

        mdx9a.device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Blue, 1.0F, 0)

        ' This is called before the world matrix is read below, so the rotation by angolo is
        ' included in the shader constants.
        mdx9a.muoviObj(1.0F, 1.0F, 1.0F, 0.0F, angolo, 0.0F, 0.0F, 0.0F, 0.0F)


        'imposta la vertex shader pertinente
        matrice = Matrix.Multiply(mdx9a.device.Transform.World, mdx9a.device.Transform.View)
        matrice.MultiplyTranspose(mdx9a.device.Transform.Projection)
        mdx9a.device.SetVertexShaderConstant(0, New Matrix() {matrice})

        matrice = Matrix.MultiplyTranspose(mdx9a.device.Transform.World, mdx9a.device.Transform.View)
        ' The transposed world·view matrix fills c4 to c7, so the next free register is c8.
        mdx9a.device.SetVertexShaderConstant(4, New Matrix() {matrice})

        'setta pos della luce e posizione della camera
        mdx9a.device.SetVertexShaderConstant(8, New Single() {1.0F, -1.0F, -1.0F, 0.0F})
        ' This is the same eye position passed to LookAtLH in creaGrafica; the two must be changed
        ' together.
        mdx9a.device.SetVertexShaderConstant(9, New Single() {100.0F, 100.0F, -500.0F, 0.0F})

        mdx9a.device.SetVertexShaderConstant(10, New Single() {800.0F, 0.0F, 0.0F, 0.0F})




        mdx9a.device.BeginScene()

        'mostra meshes e risorse visibili su schermo, ricorda che i dati sulla superficie vanno ai 3 mrt (che hanno formato A8R8G8B8)
        Dim i As Integer
        ' The loop runs up to and including numX, binding texture i to stage 0 before drawing
        ' subset i.
        For i = 0 To m.numX
            mdx9a.device.SetTexture(0, m.tex(i))
            m.mesh.DrawSubset(i)
        Next

        mdx9a.device.EndScene()

    End Sub

    'renderizza il depth space con filtro Sobel applicato
    Sub sobelDepth()
        'render su T4, preleva depth da S2
        mdx9a.device.SetRenderTarget(0, s4)
        mdx9a.device.SetRenderTarget(1, Nothing)
        mdx9a.device.SetRenderTarget(2, Nothing)
        mdx9a.device.VertexDeclaration = vDecla
        mdx9a.device.VertexShader = Nothing
        'setta filtro sobel
        mdx9a.device.PixelShader = pShad2
        mdx9a.device.Viewport = vp

        mdx9a.device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.White, 1.0F, 0)
        mdx9a.device.BeginScene()
        mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
        mdx9a.device.SetTexture(0, t2)
        ' The same Sobel shader pShad2 runs here on depth (t2) and in sobelNormal on normals (t3).
        mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici2)

        mdx9a.device.EndScene()

    End Sub


    Sub sobelNormal()
        'render su T5, preleva normal da S3
        mdx9a.device.SetRenderTarget(0, s5)
        mdx9a.device.SetRenderTarget(1, Nothing)
        mdx9a.device.SetRenderTarget(2, Nothing)
        mdx9a.device.VertexDeclaration = Nothing
        mdx9a.device.VertexShader = Nothing
        'setta filtro sobel
        mdx9a.device.PixelShader = pShad2
        mdx9a.device.Viewport = vp

        mdx9a.device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.White, 1.0F, 0)
        mdx9a.device.BeginScene()
        mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
        mdx9a.device.SetTexture(0, t3)
        mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici2)

        mdx9a.device.EndScene()

    End Sub
    'unisce i risultati di T4 e T5 applicando il filtro tap, salva su T6
    Sub blurTap()
        'render su T6, preleva dati su T4 (depthOutline) e T5 (normalOutline)
        mdx9a.device.SetRenderTarget(0, s6)
        mdx9a.device.SetRenderTarget(1, Nothing)
        mdx9a.device.SetRenderTarget(2, Nothing)
        mdx9a.device.VertexDeclaration = Nothing
        mdx9a.device.VertexShader = Nothing
        'setta filtro tap
        mdx9a.device.PixelShader = pShad3
        mdx9a.device.Viewport = vp

        mdx9a.device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.White, 1.0F, 0)
        mdx9a.device.BeginScene()
        mdx9a.device.VertexFormat = CustomVertex.TransformedTextured.Format
        ' The depth edges go on stage 0 and the normal edges on stage 1; pShad3 combines them into
        ' t6.
        mdx9a.device.SetTexture(0, t4)
        mdx9a.device.SetTexture(1, t5)
        mdx9a.device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, vertici2)
        ' Stage 1 is unbound so t5 is no longer an input when sobelNormal renders into it next
        ' frame.
        mdx9a.device.SetTexture(1, Nothing)

        mdx9a.device.EndScene()
    End Sub


    ''' <summary>
    ''' End terminates the whole process, and that is what stops the render thread.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        End
    End Sub

    'keydown event
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Right
                pass = pass + 1
                ' pass cycles through 0 to 6, matching the cases drawn and labelled in mainLoop.
                If pass > 6 Then pass = 0
            Case Keys.A
                ' angolo changes in steps of 5 with no wrap or bound, and standardR passes it to
                ' muoviObj on every frame.
                angolo -= 5
            Case Keys.D
                angolo += 5
        End Select

    End Sub


End Class
