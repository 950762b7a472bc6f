' Stand-in for Managed DirectX (namespace Microsoft.DirectX.Direct3D) written for this project: the
' renderer draws nothing, the math is real. The Device keeps the state the code sets; vertex buffers
' keep the vertices written into them. Only the members the project calls.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    Public Class Device
        Implements IDisposable

        ''' <summary>Raised by Reset.</summary>
        Public Event DeviceReset As EventHandler
        Private ReadOnly _transform As New Transforms()
        Private ReadOnly _renderState As New RenderStates()
        Private ReadOnly _lights As New LightsCollection()
        Public Material As Material
        Public VertexFormat As VertexFormats

        ''' <summary>
        ''' Unlike Managed DirectX, whose Device constructor creates a device for the window and
        ''' throws when it cannot, this stub ignores every argument and always succeeds.
        ''' </summary>
        Public Sub New(adapter As Integer, deviceType As DeviceType, renderWindow As Control, behaviorFlags As CreateFlags, ParamArray presentationParameters As PresentParameters())
        End Sub

        Public ReadOnly Property Transform As Transforms
            Get
                Return _transform
            End Get
        End Property

        Public ReadOnly Property RenderState As RenderStates
            Get
                Return _renderState
            End Get
        End Property

        Public ReadOnly Property Lights As LightsCollection
            Get
                Return _lights
            End Get
        End Property

        Public Sub Clear(flags As ClearFlags, color As Color, zdepth As Single, stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        Public Sub SetStreamSource(streamNumber As Integer, streamData As VertexBuffer, offsetInBytes As Integer)
        End Sub

        Public Sub SetTexture(stage As Integer, texture As Texture)
        End Sub

        Public Sub DrawPrimitives(primitiveType As PrimitiveType, startVertex As Integer, primitiveCount As Integer)
        End Sub

        ''' <summary>The stand-in device is never lost: result 0, returns True.</summary>
        Public Function CheckCooperativeLevel(ByRef result As Integer) As Boolean
            result = 0
            Return True
        End Function

        ''' <summary>
        ''' The presentation parameters are ignored and nothing is rebuilt; only DeviceReset is
        ''' raised. The real Reset recreates the device with the new parameters.
        ''' </summary>
        Public Sub Reset(ParamArray presentationParameters As PresentParameters())
            RaiseEvent DeviceReset(Me, EventArgs.Empty)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Transforms
        Public World As Matrix = Matrix.Identity
        Public View As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
    End Class

    Public Class RenderStates
        Public CullMode As Cull
        Public ZBufferEnable As Boolean
        Public Lighting As Boolean
        Public Ambient As Color
    End Class

    Public Class LightsCollection
        Private ReadOnly _items As New List(Of Light)

        Default Public ReadOnly Property Item(index As Integer) As Light
            Get
                Do While _items.Count <= index
                    _items.Add(New Light())
                Loop
                Return _items(index)
            End Get
        End Property
    End Class

    Public Class Light
        Public Type As LightType
        Public Diffuse As Color
        Public Direction As Vector3
        Public Enabled As Boolean

        ''' <summary>
        ''' This Update has an empty body, so no light reaches any device. In Managed DirectX it
        ''' commits the light's fields to the device.
        ''' </summary>
        Public Sub Update()
        End Sub
    End Class

    Public Structure Material
        Public Diffuse As Color
        Public Ambient As Color
    End Structure

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class Texture
        Implements IDisposable

        ''' <summary>
        ''' This constructor ignores the device, bitmap, usage and pool, so the texture holds no
        ''' image. The real constructor uploads the bitmap into a texture on the device.
        ''' </summary>
        Public Sub New(device As Device, image As Bitmap, usage As Usage, pool As Pool)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class VertexBuffer
        Implements IDisposable

        Private ReadOnly _vertices As Array

        Public Sub New(typeVertexType As Type, numVerts As Integer, device As Device, usage As Usage, vertexFormat As VertexFormats, pool As Pool)
            _vertices = Array.CreateInstance(typeVertexType, numVerts)
        End Sub

        ''' <summary>Returns the buffer's own vertex array, so what is written into it is kept and a later Lock reads it back.</summary>
        Public Function Lock(offsetToLock As Integer, flags As LockFlags) As Array
            Return _vertices
        End Function

        Public Sub Unlock()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class CustomVertex
        Private Sub New()
        End Sub

        Public Structure PositionNormalColored
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse
            Public X, Y, Z, Nx, Ny, Nz As Single
            Public Color As Integer

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property

            Public Property Normal As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        Public Structure PositionNormalTextured
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public X, Y, Z, Nx, Ny, Nz As Single
            Public Tu, Tv As Single

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property

            Public Property Normal As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure
    End Class

    Public Class DeviceLostException
        Inherits DirectXException
    End Class

    Public Class DeviceNotResetException
        Inherits DirectXException
    End Class

    <Flags>
    Public Enum VertexFormats
        Position = &H2
        Normal = &H10
        Diffuse = &H40
        Texture1 = &H100
    End Enum

    <Flags>
    Public Enum Usage
        [WriteOnly] = &H8
        Dynamic = &H200
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
    End Enum

    Public Enum LightType
        Directional = 3
    End Enum

    Public Enum PrimitiveType
        LineList = 2
        TriangleList = 4
    End Enum

    <Flags>
    Public Enum LockFlags
        None = 0
    End Enum

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags>
    Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
        MixedVertexProcessing = &H80
    End Enum

    <Flags>
    Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    Public Enum Cull
        None = 1
    End Enum

End Namespace
