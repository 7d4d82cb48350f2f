' Stand-in for Managed DirectX 9 (Microsoft.DirectX): the vector and matrix that OutLine uses.
' The matrix math is real, handed on to System.Numerics where it does the work; its LookAt and
' Perspective are right-handed, so the left-handed forms are written out here.
Imports N = System.Numerics

Namespace Microsoft.DirectX

    ''' <summary>
    ''' Only the fields and a constructor are here; the real Vector3 also has its own Dot, Cross and
    ''' Normalize, which this stub gets from System.Numerics through ToNumerics.
    ''' </summary>
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX
            Y = valueY
            Z = valueZ
        End Sub

        Friend Function ToNumerics() As N.Vector3
            Return New N.Vector3(X, Y, Z)
        End Function
    End Structure

    ' Row vectors, as Direct3D: the translation is in M41..M43.
    Public Structure Matrix
        ''' <summary>
        ''' A Matrix declared without a value is all zeros in this stub and in the real one, but
        ''' this stub has no Matrix.Identity, which the real structure offers.
        ''' </summary>
        Public M11, M12, M13, M14 As Single
        Public M21, M22, M23, M24 As Single
        Public M31, M32, M33, M34 As Single
        Public M41, M42, M43, M44 As Single

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Return FromNumerics(left.ToNumerics() * right.ToNumerics())
        End Function

        ' The transpose of left x right, the layout that vertex shader constants take.
        Public Shared Function MultiplyTranspose(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Return FromNumerics(N.Matrix4x4.Transpose(left.ToNumerics() * right.ToNumerics()))
        End Function

        ' This matrix becomes the transpose of itself x right.
        Public Sub MultiplyTranspose(ByVal right As Matrix)
            SetFrom(N.Matrix4x4.Transpose(ToNumerics() * right.ToNumerics()))
        End Sub

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Return FromNumerics(N.Matrix4x4.CreateScale(x, y, z))
        End Function

        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
            Return FromNumerics(N.Matrix4x4.CreateFromYawPitchRoll(yaw, pitch, roll))
        End Function

        Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Return FromNumerics(N.Matrix4x4.CreateTranslation(x, y, z))
        End Function

        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim eye As N.Vector3 = cameraPosition.ToNumerics()
            Dim zAxis As N.Vector3 = N.Vector3.Normalize(cameraTarget.ToNumerics() - eye)
            Dim xAxis As N.Vector3 = N.Vector3.Normalize(N.Vector3.Cross(cameraUpVector.ToNumerics(), zAxis))
            Dim yAxis As N.Vector3 = N.Vector3.Cross(zAxis, xAxis)
            Return FromNumerics(New N.Matrix4x4(xAxis.X, yAxis.X, zAxis.X, 0, xAxis.Y, yAxis.Y, zAxis.Y, 0, xAxis.Z, yAxis.Z, zAxis.Z, 0,
                                                -N.Vector3.Dot(xAxis, eye), -N.Vector3.Dot(yAxis, eye), -N.Vector3.Dot(zAxis, eye), 1))
        End Function

        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim yScale As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim zScale As Single = zfarPlane / (zfarPlane - znearPlane)
            Return FromNumerics(New N.Matrix4x4(yScale / aspectRatio, 0, 0, 0, 0, yScale, 0, 0, 0, 0, zScale, 1, 0, 0, -znearPlane * zScale, 0))
        End Function

        Private Function ToNumerics() As N.Matrix4x4
            Return New N.Matrix4x4(M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44)
        End Function

        Private Shared Function FromNumerics(ByVal m As N.Matrix4x4) As Matrix
            Dim result As Matrix
            result.SetFrom(m)
            Return result
        End Function

        Private Sub SetFrom(ByVal m As N.Matrix4x4)
            M11 = m.M11 : M12 = m.M12 : M13 = m.M13 : M14 = m.M14
            M21 = m.M21 : M22 = m.M22 : M23 = m.M23 : M24 = m.M24
            M31 = m.M31 : M32 = m.M32 : M33 = m.M33 : M34 = m.M34
            M41 = m.M41 : M42 = m.M42 : M43 = m.M43 : M44 = m.M44
        End Sub
    End Structure

End Namespace
