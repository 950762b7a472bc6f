' Stand-in for Managed DirectX (namespace Microsoft.DirectX) written for this project: the renderer
' draws nothing, the math is real. Only the members the project calls.
Namespace Microsoft.DirectX

    Public Class DirectXException
        Inherits Exception
    End Class

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(valueX As Single, valueY As Single, valueZ As Single)
            X = valueX
            Y = valueY
            Z = valueZ
        End Sub
    End Structure

    ''' <summary>
    ''' Row-vector convention as in Direct3D: a point is transformed as v * M, so in
    ''' Multiply(a, b) the transform a is applied first.
    ''' </summary>
    Public Structure Matrix
        Public M11, M12, M13, M14 As Single
        Public M21, M22, M23, M24 As Single
        Public M31, M32, M33, M34 As Single
        Public M41, M42, M43, M44 As Single

        Public Shared ReadOnly Property Identity As Matrix
            Get
                Dim m As New Matrix()
                m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
                Return m
            End Get
        End Property

        Public Shared Function Multiply(left As Matrix, right As Matrix) As Matrix
            Dim a As Single(,) = left.ToArray(), b As Single(,) = right.ToArray()
            Dim c(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    c(i, j) = a(i, 0) * b(0, j) + a(i, 1) * b(1, j) + a(i, 2) * b(2, j) + a(i, 3) * b(3, j)
                Next
            Next
            Return FromArray(c)
        End Function

        Public Shared Function RotationX(angle As Single) As Matrix
            Dim m As Matrix = Identity, c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            m.M22 = c : m.M23 = s : m.M32 = -s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationY(angle As Single) As Matrix
            Dim m As Matrix = Identity, c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            m.M11 = c : m.M13 = -s : m.M31 = s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationZ(angle As Single) As Matrix
            Dim m As Matrix = Identity, c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            m.M11 = c : m.M12 = s : m.M21 = -s : m.M22 = c
            Return m
        End Function

        Public Shared Function Translation(offsetX As Single, offsetY As Single, offsetZ As Single) As Matrix
            Dim m As Matrix = Identity
            m.M41 = offsetX : m.M42 = offsetY : m.M43 = offsetZ
            Return m
        End Function

        Public Shared Function Scaling(sx As Single, sy As Single, sz As Single) As Matrix
            Dim m As Matrix = Identity
            m.M11 = sx : m.M22 = sy : m.M33 = sz
            Return m
        End Function

        ''' <summary>Right-handed view matrix: the camera at cameraPosition looks towards cameraTarget.</summary>
        Public Shared Function LookAtRH(cameraPosition As Vector3, cameraTarget As Vector3, cameraUpVector As Vector3) As Matrix
            Dim zAxis As Vector3 = Normalize(New Vector3(cameraPosition.X - cameraTarget.X, cameraPosition.Y - cameraTarget.Y, cameraPosition.Z - cameraTarget.Z))
            Dim xAxis As Vector3 = Normalize(Cross(cameraUpVector, zAxis))
            Dim yAxis As Vector3 = Cross(zAxis, xAxis)
            Dim m As Matrix = Identity
            m.M11 = xAxis.X : m.M12 = yAxis.X : m.M13 = zAxis.X
            m.M21 = xAxis.Y : m.M22 = yAxis.Y : m.M23 = zAxis.Y
            m.M31 = xAxis.Z : m.M32 = yAxis.Z : m.M33 = zAxis.Z
            m.M41 = -Dot(xAxis, cameraPosition) : m.M42 = -Dot(yAxis, cameraPosition) : m.M43 = -Dot(zAxis, cameraPosition)
            Return m
        End Function

        ''' <summary>Right-handed perspective projection; fieldOfViewY in radians, depth mapped to 0..1.</summary>
        Public Shared Function PerspectiveFovRH(fieldOfViewY As Single, aspectRatio As Single, znearPlane As Single, zfarPlane As Single) As Matrix
            Dim yScale As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim m As New Matrix()
            m.M11 = yScale / aspectRatio
            m.M22 = yScale
            m.M33 = zfarPlane / (znearPlane - zfarPlane)
            m.M34 = -1
            m.M43 = znearPlane * zfarPlane / (znearPlane - zfarPlane)
            Return m
        End Function

        Private Function ToArray() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function FromArray(a As Single(,)) As Matrix
            Dim m As Matrix
            m.M11 = a(0, 0) : m.M12 = a(0, 1) : m.M13 = a(0, 2) : m.M14 = a(0, 3)
            m.M21 = a(1, 0) : m.M22 = a(1, 1) : m.M23 = a(1, 2) : m.M24 = a(1, 3)
            m.M31 = a(2, 0) : m.M32 = a(2, 1) : m.M33 = a(2, 2) : m.M34 = a(2, 3)
            m.M41 = a(3, 0) : m.M42 = a(3, 1) : m.M43 = a(3, 2) : m.M44 = a(3, 3)
            Return m
        End Function

        Private Shared Function Cross(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Private Shared Function Dot(a As Vector3, b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Private Shared Function Normalize(v As Vector3) As Vector3
            Dim l As Single = CSng(Math.Sqrt(Dot(v, v)))
            If l = 0 Then Return v
            Return New Vector3(v.X / l, v.Y / l, v.Z / l)
        End Function
    End Structure

End Namespace
