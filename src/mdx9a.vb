#Region " Imports "

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

#End Region

'funzioni m3d di supporto: creano il device Direct3D e caricano le risorse usate da Form1
Module mdx9a

#Region "Variabili m3d"
    Public device As Device 'il device Direct3D
    Public sprite As Sprite 'disegna le texture 2D a schermo
    'cartella di OutLine.exe, dove stanno mondo.x, gli shader e pen.dds
    Public AppPath As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)

    'layout dei vertici: posizione, normale, una coordinata texture (gli input di vertexS.txt)
    Dim elementiStandard() As VertexElement = { _
        New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0), _
        New VertexElement(0, 12, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Normal, 0), _
        New VertexElement(0, 24, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0), _
        VertexElement.VertexDeclarationEnd}
#End Region

    'oggetto X: la mesh e una texture per materiale
    Public Class oggX
        Public mesh As Mesh
        Public tex() As Texture 'Nothing dove il materiale non ha texture
        Public numX As Integer 'indice dell'ultimo subset
    End Class

#Region " Device "

    'crea il device sulla finestra; in finestra larghezza e altezza 0 prendono le dimensioni della finestra
    'bitColore: 16 o 32, altrimenti il formato del desktop; hardware False crea il device di riferimento (emulato)
    Public Sub creaSchermo(ByVal larghezza As Integer, ByVal altezza As Integer, ByVal bitColore As Integer, ByVal finestra As IntPtr, ByVal inFinestra As Boolean, ByVal vSync As Boolean, ByVal adattatore As Integer, ByVal hardware As Boolean)
        Dim pp As New PresentParameters
        pp.Windowed = inFinestra
        pp.SwapEffect = SwapEffect.Discard
        pp.BackBufferWidth = larghezza
        pp.BackBufferHeight = altezza
        Select Case bitColore
            Case 16
                pp.BackBufferFormat = Format.R5G6B5
            Case 32
                pp.BackBufferFormat = Format.X8R8G8B8
            Case Else
                pp.BackBufferFormat = Format.Unknown
        End Select
        'serve lo z-buffer: Form1 lo pulisce a ogni passo
        pp.EnableAutoDepthStencil = True
        pp.AutoDepthStencilFormat = DepthFormat.D16
        If vSync Then
            pp.PresentationInterval = PresentInterval.One
        Else
            pp.PresentationInterval = PresentInterval.Immediate
        End If

        If hardware Then
            device = New Device(adattatore, DeviceType.Hardware, finestra, CreateFlags.HardwareVertexProcessing, pp)
        Else
            device = New Device(adattatore, DeviceType.Reference, finestra, CreateFlags.SoftwareVertexProcessing, pp)
        End If
    End Sub

    'lo sprite e gli stati di partenza: filtro lineare sui sampler dei passi, ogni stage con le sue coordinate
    Public Sub iniziatutto()
        sprite = New Sprite(device)
        Dim i As Integer
        For i = 0 To 2
            device.SamplerState(i).MinFilter = TextureFilter.Linear
            device.SamplerState(i).MagFilter = TextureFilter.Linear
            device.TextureState(i).TextureCoordinateIndex = i
        Next
    End Sub

#End Region

#Region " Risorse "

    'carica un file .x con i suoi materiali; le texture si cercano in cartella
    'caricaTexture: carica le texture dei materiali; conNormali: la mesh prende il layout di standardVertexD
    Public Function creaMesh(ByVal file As String, ByVal caricaTexture As Boolean, ByVal conNormali As Boolean, ByVal cartella As String) As oggX
        Dim materiali() As ExtendedMaterial = Nothing
        Dim ogg As New oggX
        ogg.mesh = Mesh.FromFile(file, MeshFlags.Managed, device, materiali)
        If conNormali Then ogg.mesh = ogg.mesh.Clone(MeshFlags.Managed, elementiStandard, device)

        ogg.numX = materiali.Length - 1
        ReDim ogg.tex(ogg.numX)
        Dim i As Integer
        For i = 0 To ogg.numX
            If caricaTexture And materiali(i).TextureFilename <> "" Then
                ogg.tex(i) = TextureLoader.FromFile(device, cartella + "\" + materiali(i).TextureFilename)
            End If
        Next
        Return ogg
    End Function

    Public Function standardVertexD() As VertexDeclaration
        Return New VertexDeclaration(device, elementiStandard)
    End Function

    Public Function CompilaVertexShader(ByVal file As String, ByVal entry As String, ByVal profilo As String) As VertexShader
        Return New VertexShader(device, ShaderLoader.CompileShaderFromFile(file, entry, profilo))
    End Function

    Public Function CompilaPixelShader(ByVal file As String, ByVal entry As String, ByVal profilo As String) As PixelShader
        Return New PixelShader(device, ShaderLoader.CompileShaderFromFile(file, entry, profilo))
    End Function

    Public Function creaFont(ByVal f As System.Drawing.Font) As Microsoft.DirectX.Direct3D.Font
        Return New Microsoft.DirectX.Direct3D.Font(device, f)
    End Function

#End Region

    'matrice world: scala, poi rotazione (angoli in gradi), poi traslazione
    Public Sub muoviObj(ByVal scalaX As Single, ByVal scalaY As Single, ByVal scalaZ As Single, ByVal rotX As Single, ByVal rotY As Single, ByVal rotZ As Single, ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Dim gradi As Single = CSng(Math.PI / 180)
        Dim rotazione As Matrix = Matrix.RotationYawPitchRoll(rotY * gradi, rotX * gradi, rotZ * gradi)
        device.Transform.World = Matrix.Multiply(Matrix.Multiply(Matrix.Scaling(scalaX, scalaY, scalaZ), rotazione), Matrix.Translation(x, y, z))
    End Sub

End Module
