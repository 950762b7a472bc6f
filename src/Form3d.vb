' Shows the current drawing in 3D through Direct3D. Create3dDrawing copies the drawing's objects
' into drawing slot 8, shifts them so the model box is centred on the origin, and flattens them
' into triangle, line and textured-vertex arrays, with an optional terrain mesh after them.
' OnCreateDevice loads those arrays into vertex buffers on the device that Initialize3dGraphics
' creates. Render then clears, lights and places the camera through SetupViewMatrices, and draws
' the buffers, merging moving train geometry each frame when running rails are on. Keyboard, mouse
' and wheel handlers change shared camera globals and call Render. Option controls write settings
' into both the 3D copy and the 2D drawing, and the code rebuilds buffers with ResetData followed
' by OnCreateDevice whenever the arrays or the window size change.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Public Class Form3d
#Region " Global Defines "
    ''' <summary>
    ''' Device vertex buffer holding TheTriangleList. OnCreateDevice fills it, ResetData releases
    ''' it, and Render binds it as stream 0 for the coloured-triangle pass.
    ''' </summary>
    Dim VertexBufferList As VertexBuffer = Nothing
    ''' <summary>
    ''' Device vertex buffer holding TheLineList, drawn by Render as a line list after the
    ''' triangles.
    ''' </summary>
    Dim LineVertexList As VertexBuffer = Nothing
    ''' <summary>
    ''' Vertex buffer for TheTextures. It is created in Pool.Default, unlike the other two buffers,
    ''' which use Pool.Managed.
    ''' </summary>
    Dim TextureVertexList As VertexBuffer = Nothing

    ''' <summary>
    ''' Count of static vertices at the front of TheTriangleList (object triangles plus terrain
    ''' mesh), as set by Create3dDrawing. Render appends train triangles after this index and draws
    ''' nothing while it is 0.
    ''' </summary>
    Dim TerrainVertices As Integer
    ''' <summary>
    ''' Number of triangle vertices loaded into VertexBufferList: TerrainVertices alone, or
    ''' TerrainVertices plus the train triangles that Render appends.
    ''' </summary>
    Dim TotalVertices As Integer
    ''' <summary>
    ''' Static line vertex count from Create3dDrawing. It is the offset at which Render appends
    ''' running-rail lines, while TotalLineVertices holds the count that includes them.
    ''' </summary>
    Dim TotalLineTerrainVertices As Integer
    ''' <summary>
    ''' Triangle-list vertices, three per triangle, in model space after the ModelDX/DY/DZ shift.
    ''' Create3dDrawing resets it to a single element, and an upper bound of 0 is read as empty.
    ''' </summary>
    Dim TheTriangleList(0) As point3dC
    ''' <summary>
    ''' Line-list vertices, two per line, in the same model space and with the same single-element
    ''' empty state as TheTriangleList.
    ''' </summary>
    Dim TheLineList(0) As point3dC
    ''' <summary>
    ''' Textured vertices in groups of three. Each vertex's clr holds the TextureIndexList position
    ''' of the object whose bitmap textures that triangle.
    ''' </summary>
    Dim TheTextures As New List(Of VertX) 'VertX
    ''' <summary>
    ''' Render fills TexturesList in this order, holding Nothing for objects whose bmp is Nothing. VertX.clr is
    ''' stored as a position in this list and used as a position in TexturesList.
    ''' </summary>
    Dim TextureIndexList As New List(Of Integer)
    ''' <summary>
    ''' Device textures, rebuilt by Render while ResetTexture is set. Entries can be Nothing, and
    ''' triangles that point at such an entry are not drawn.
    ''' </summary>
    Dim TexturesList As New List(Of Texture)
    ''' <summary>
    ''' Stays Nothing until Initialize3dGraphics succeeds, and again after Form3d_Closing. Render
    ''' and the mouse-move handler return early while it is Nothing.
    ''' </summary>
    Public device As Device = Nothing
    Private presentParams As New PresentParameters()
    ''' <summary>
    ''' Set when textures must be recreated on the next Render (after device creation, a resize or
    ''' ResetData(True)). Render clears it once TexturesList has been rebuilt.
    ''' </summary>
    Dim ResetTexture As Boolean = False
    ''' <summary>
    ''' Index of the 2D drawing that was current when Create3dDrawing last ran. Form3d_Closing
    ''' copies the 3D settings back into this drawing.
    ''' </summary>
    Dim startcurrentdrawingindex3d As Integer
    Dim lastCurrentDrawingIndex As Integer
#End Region

    ' used to place buttons in listbox
    Dim boxwidth As Integer
    Dim UpdateScreen As Boolean
    Dim cancelsetup As Boolean
    ''' <summary>
    ''' Non-zero while a mouse button is held over the form. The mouse-move handler ignores motion
    ''' while it is 0.
    ''' </summary>
    Dim Mousedown3d As Integer
    ''' <summary>
    ''' Last mouse position. It is updated at the end of each mouse-move event, so each drag delta
    ''' covers only the movement since the previous event.
    ''' </summary>
    Dim Mousedown3dx As Integer
    Dim Mousedown3dy As Integer
    ''' <summary>
    ''' Modifier state captured at mouse-down. A value of 1 slows drags to 20%, and any other value
    ''' leaves full speed.
    ''' </summary>
    Dim MouseDownShift3d As Integer
    Dim terrainrows As Integer
    Dim terraincols As Integer
    Dim TotalLineVertices As Integer
    ''' <summary>
    ''' Sentinel height, BaseElevation minus 0.1, written into every terrain3d cell in grid mode. A
    ''' terrain triangle whose three corners still hold it is not generated.
    ''' </summary>
    Dim noelevation As Single
    Dim BaseElevationDZ As Single
    Dim ViewRotationAngle As Single
    Dim CancelDrawing3d As Boolean
    Dim toolTip1 As New ToolTip
    ''' <summary>
    ''' Snapshot of the 3D area made by Button11_Click and drawn by OnPrintPage. It has to be set
    ''' before printing starts.
    ''' </summary>
    Private PrintPicture As Bitmap

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the Initialize Component() call
    End Sub

    ''' <summary>
    ''' Creates the Direct3D device on this form, builds the geometry and buffers, and returns True
    ''' on success. It first tries mixed vertex processing. If that constructor raises a
    ''' DirectXException, a second attempt uses software vertex processing. An exception raised
    ''' after the device exists returns False instead.
    ''' </summary>
    Public Function Initialize3dGraphics(WinHandle As IntPtr) As Boolean

        Dim RetryFlag As Boolean
        Dim resetRetryFlag As Boolean
        Try

            ' An earlier device is released first, so repeated calls do not keep two devices
            ' alive.
            If Not (device Is Nothing) Then
                device.Dispose()
                device = Nothing
            End If
            rendercancel = False
            Dim newcurrentdrawingindex As Integer = startcurrentdrawingindex3d

            ' set up present params
            presentParams.Windowed = True
            ' Windowed rendering with a discarded back buffer and a 16-bit depth buffer. The
            ' ZBufferEnable state in OnResetDevice and the depth clear in Render depend on this
            ' depth buffer.
            presentParams.SwapEffect = SwapEffect.Discard
            presentParams.EnableAutoDepthStencil = True
            presentParams.AutoDepthStencilFormat = DepthFormat.D16

            ' RetryFlag is True only around the constructor. That lets the Catch tell a creation
            ' failure (retry in software) from any later failure (return False).
            RetryFlag = True
            device = New Device(0, DeviceType.Hardware, Me, CreateFlags.MixedVertexProcessing, New PresentParameters() _
            {presentParams})
            RetryFlag = False
            ' Geometry must exist before OnCreateDevice copies it into buffers. Create3dDrawing
            ' also sets TerrainVertices, which Render needs to be non-zero before it draws.
            If Not CancelCreate3dDrawing Then Create3dDrawing()
            If CancelDrawing3d Then CancelDrawing3d = False
            ' With this handler registered, render states and lights are reapplied every time
            ' device.Reset runs, as in Render's not-reset recovery. It is also called directly
            ' once, because this new device has not been reset yet.
            AddHandler device.DeviceReset, AddressOf Me.OnResetDevice
            OnResetDevice(device, Nothing)
            OnCreateDevice(device, Nothing)
            ' Makes Render create textures on the new device at its first frame.
            ResetTexture = True

            Setup3dMisc(CurrentDrawingIndex)
            Return True

        Catch DXE As Microsoft.DirectX.DirectXException
            ' if first attempt at mixed vertex processing doesn't work, try software vertex processing  
            If RetryFlag = True Then
                resetRetryFlag = True
            Else
                Return False
            End If
        End Try
        ' The software fallback repeats the setup but does not call Create3dDrawing. Its buffers
        ' are therefore filled from whatever arrays an earlier build left.
        If resetRetryFlag = True Then
            Try

                device = New Device(0, DeviceType.Hardware, Me, CreateFlags.SoftwareVertexProcessing, New PresentParameters() _
                {presentParams})
                AddHandler device.DeviceReset, AddressOf Me.OnResetDevice
                OnResetDevice(device, Nothing)
                OnCreateDevice(device, Nothing)
                ResetTexture = True
                Setup3dMisc(CurrentDrawingIndex)
                Return True

            Catch ex As Exception
                Return False

            End Try
        End If

    End Function


    ''' <summary>
    ''' Puts the camera for the given view type back to its defaults and resets zoom to the model
    ''' size in View3d.Max. Types 0 and 3 also set their camera globals. Cab (1) and overhead (2)
    ''' get only the scale reset, since their camera follows the train.
    ''' </summary>
    Private Sub Initialize3dView(viewtype As Integer)

        View3d.Crscale3d = View3d.Max
        View3d.ViewData(View3d.ViewType).Crscale3d = View3d.Max

        If Not (device Is Nothing) Then
            ' Setup the world, view, and projection matrices

            device.Transform.World = Matrix.Identity
            ' Each rotation and translation here is zero, so the world matrix stays the identity.
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationX(0.0F))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationY(0.0F))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationZ(0.0F))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.Translation(0.0F, 0.0F, 0.0F))
        End If

        Select Case viewtype
            Case 0 ' bev
                ' At a phi of exactly 90, the bird's-eye eye would sit straight above the origin
                ' on the z axis, parallel to the (0,0,1) up vector used by LookAtRH in
                ' SetupViewMatrices. The 0.0001 keeps the two from being exactly parallel.
                rotatePhiAngle = 90 + 0.0001
                rotate3dx = 0
                rotate3dy = 0
                rotate3dz = 270
                translate3dx = 0
                translate3dy = 0
                translate3dz = 0
            Case 3 ' walkthrough
                translate3dx = 0
                ' Walk-through starts south of the centre, slightly raised, and facing +y (azimuth
                ' 90). Example: a View3d.Max of 1300 gives y = -1000 and z = 43.3.
                translate3dy = -(View3d.Max / 1.3)
                translate3dz = (View3d.Max / 30)
                CameraAzimuth = 90
                CameraZenith = 0
                rotate3dx = 0
                rotate3dy = 0
                rotate3dz = 0
        End Select

    End Sub


    ''' <summary>
    ''' Copies TheTriangleList, TheLineList and TheTextures into new vertex buffers on the sender
    ''' device and computes per-vertex normals for lighting. It only assigns new buffers, so callers
    ''' release the old ones with ResetData first. Triangle and texture counts must be multiples of
    ''' 3, because at the start of every triple the code writes normals for i, i+1 and i+2.
    ''' </summary>
    Public Sub OnCreateDevice(sender As Object, e As EventArgs)

        ' With onerrflag set, a runtime error does not stop the routine, and execution continues
        ' at the next statement. The same pattern is used throughout the form.
        If onerrflag Then On Error Resume Next
        Dim dev As Device = DirectCast(sender, Device)

        Dim i As Integer
        Dim v0 As point3dC
        Dim vq2 As CustomVertex.PositionNormalColored()

        ' load the triangle list into the vertex buffer
        If TotalVertices > 0 Then
            ' In the managed pool Direct3D keeps its own copy of the data, so this buffer survives
            ' device resets.
            VertexBufferList = New VertexBuffer(GetType(CustomVertex.PositionNormalColored), TotalVertices, dev, Usage.WriteOnly, CustomVertex.PositionNormalColored.Format, Pool.Managed)
            ' A buffer of exactly one vertex is created but not filled, since the normal step
            ' reads i+1 and i+2.
            If TotalVertices > 1 Then
                vq2 = CType(VertexBufferList.Lock(0, LockFlags.None), CustomVertex.PositionNormalColored())
                For i = 0 To TotalVertices - 1
                    vq2(i).Position = New Vector3(TheTriangleList(i).x, TheTriangleList(i).y, TheTriangleList(i).z)
                    ' Detects the first vertex of each triangle, because i/3 minus its integer
                    ' part is 0 only for multiples of 3. Example: i = 6 gives 2 - 2 = 0, while i =
                    ' 7 gives 2.333 - 2 = 0.333.
                    If (i / 3) - Fix(i / 3) < 0.00001 Then 'first of the 3 vertexes
                        ' The three calls pass cyclic rotations of the same vertex order, each
                        ' putting one vertex in the middle argument, so the winding is the same
                        ' for all three normals.
                        v0 = CalcNormal(TheTriangleList(i + 2), TheTriangleList(i + 0), TheTriangleList(i + 1))
                        vq2(i).Normal() = New Vector3(v0.x, v0.y, v0.z)
                        v0 = CalcNormal(TheTriangleList(i + 0), TheTriangleList(i + 1), TheTriangleList(i + 2))
                        vq2(i + 1).Normal() = New Vector3(v0.x, v0.y, v0.z)
                        v0 = CalcNormal(TheTriangleList(i + 1), TheTriangleList(i + 2), TheTriangleList(i + 0))
                        vq2(i + 2).Normal() = New Vector3(v0.x, v0.y, v0.z)
                    End If
                    vq2(i).Color = TheTriangleList(i).c
                Next
                VertexBufferList.Unlock()
            End If
        End If
        If TotalLineVertices > 0 Then
            ' Lines are stored in the same vertex format as the triangles, but only position and
            ' colour are written.
            LineVertexList = New VertexBuffer(GetType(CustomVertex.PositionNormalColored), TotalLineVertices, dev, Usage.WriteOnly, CustomVertex.PositionNormalColored.Format, Pool.Managed)
            ' load the line list into the vertex buffer
            Dim vq2a As CustomVertex.PositionNormalColored() = DirectCast(LineVertexList.Lock(0, LockFlags.None), CustomVertex.PositionNormalColored())
            For i = 0 To TotalLineVertices - 1
                vq2a(i).Position = New Vector3(TheLineList(i).x, TheLineList(i).y, TheLineList(i).z)
                vq2a(i).Color = TheLineList(i).c
            Next
            LineVertexList.Unlock()
        End If
        If TheTextures.Count > 0 Then
            ' texture stuff
            Dim v As VertX

            ' load the triangle list into the vertex buffer for the pictures
            Dim vq2t As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured() 'txt
            ' The texture buffer is built on the device field, while the coloured buffers above
            ' use dev. TextureVertexList is assigned only after the buffer has been filled and
            ' unlocked.
            Dim TextureBuffer As VertexBuffer = New VertexBuffer(GetType(Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured), TheTextures.Count, device, Usage.WriteOnly, Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured.Format, Pool.Default)
            vq2t = CType(TextureBuffer.Lock(0, LockFlags.None), Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured())

            For i = 0 To TheTextures.Count - 1
                vq2t(i).Position = New Vector3(TheTextures(i).x, TheTextures(i).y, TheTextures(i).z)
                ' Same triangle-start test and rotated-order normal calculation as for the
                ' coloured triangles, here done through GetNormal on VertX values.
                If (i / 3) - Fix(i / 3) < 0.00001 Then 'first of the 3 vertexes
                    v = GetNormal(TheTextures(i + 2), TheTextures(i + 0), TheTextures(i + 1))
                    vq2t(i + 0).Normal() = New Vector3(v.x, v.y, v.z)
                    v = GetNormal(TheTextures(i + 0), TheTextures(i + 1), TheTextures(i + 2))
                    vq2t(i + 1).Normal() = New Vector3(v.x, v.y, v.z)
                    v = GetNormal(TheTextures(i + 1), TheTextures(i + 2), TheTextures(i + 0))
                    vq2t(i + 2).Normal() = New Vector3(v.x, v.y, v.z)
                End If
                ' Texture coordinates are copied from the 0/1 corner values assigned in
                ' Create3dDrawing.
                vq2t(i).Tu = TheTextures(i).Tu
                vq2t(i).Tv = TheTextures(i).Tv
            Next
            TextureBuffer.Unlock()
            TextureVertexList = TextureBuffer
        End If
    End Sub


    ''' <summary>
    ''' Reapplies state after a reset. Culling is off so both faces of every triangle draw, depth
    ''' testing is on, and SetupLights restores lighting. It acts on the device field, not on the
    ''' sender.
    ''' </summary>
    Public Sub OnResetDevice(sender As Object, e As EventArgs)

        If onerrflag Then On Error Resume Next
        Dim dev As Device = DirectCast(sender, Device)

        device.RenderState.CullMode = Cull.None
        device.RenderState.ZBufferEnable = True
        SetupLights()

    End Sub


    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)

        If onerrflag Then On Error Resume Next
        ' Every paint, including repaints after resizing, goes through Render and its early-exit
        ' checks.
        Render()

    End Sub


    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)

        If onerrflag Then On Error Resume Next
        ' Character 27 is Escape. The close is cancelled in Form3d_Closing, so the form is hidden
        ' rather than destroyed.
        If Asc(e.KeyChar) = 27 Then Me.Close()

    End Sub

    ''' <summary>
    ''' Builds the view and projection matrices for View3d.ViewType, plus a world matrix for the
    ''' bird's-eye view. It then saves the camera globals into View3d.ViewData for that type, which
    ''' RadioButtons_CheckedChanged uses to restore a view. Cab and overhead place the camera
    ''' relative to the engine car of the current train, walk-through uses translate3d with azimuth
    ''' and zenith, and any other type orbits the origin.
    ''' </summary>
    Private Sub SetupViewMatrices()


        If onerrflag Then On Error Resume Next
        Dim temprot As Boolean
        Dim pos As Integer
        Dim lastpos As Integer
        Dim t As Integer
        t = CurrentTrainIndex
        ' The engine car of the selected train anchors the cab and overhead cameras.
        pos = Drawings(CurrentDrawingIndex).Trains(t).EnginePosition
        Dim viewangle, viewrotatephiangle, rdz, tdx, tdy, tdz As Single
        Dim vx, vy, vz, vtx, vty, vtz As Single

        ' set up the view transformation
        'lookatrh(Vector3 vEye, Vector3 vAt, Vector3 vUp) 
        ' eye is camera location
        ' at is the point camera is aimed at
        ' up is the vector that points straight up to the top of the screen
        Select Case View3d.ViewType
            Case 1 ' cab

                ' The cab and overhead cameras are placed only when running rails are on and train
                ' triangles exist. Otherwise the eye and target keep their zero defaults.
                If Talrarel.RunRail And UBound(RunrailTriangles) > 0 Then
                    Dim y As Single
                    temprot = False
                    vx = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carx1 + ModelDX
                    vy = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).cary1 + ModelDY
                    ' CheckBox1 picks the higher eye: 0.7 car lengths above the front of the car
                    ' instead of 0.4. Example: a carlength of 50 gives 35 or 20 units.
                    If CheckBox1.Checked Then
                        y = 0.7
                    Else
                        y = 0.4
                    End If
                    y = y * Talrarel.carlength
                    vz = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carz1 + ModelDZ + y
                    Dim maxt As Integer = UBound(TrackDrawings(CurrentDrawingIndex).Tracks(t).track)
                    ' The target is the track point carratio steps ahead or behind, depending on
                    ' ForwardReverse, wrapped around the track's last index. Example: with maxt =
                    ' 500, a sum of 510 becomes 10 and -4 becomes 496.
                    lastpos = Drawings(CurrentDrawingIndex).Trains(t).TrackPosition + (carratio * Drawings(CurrentDrawingIndex).Trains(t).ForwardReverse)
                    If lastpos > maxt Then lastpos = lastpos - maxt
                    If lastpos < 0 Then lastpos = lastpos + maxt
                    Dim px As Single = TrackDrawings(CurrentDrawingIndex).Tracks(t).track(lastpos).x
                    Dim py As Single = TrackDrawings(CurrentDrawingIndex).Tracks(t).track(lastpos).y
                    Dim pz As Single = TrackDrawings(CurrentDrawingIndex).Tracks(t).track(lastpos).z
                    ' Reserved1 holds the look direction in degrees set by TrackBar2. Within ±15
                    ' degrees, the target sits two car lengths from the track point, along the car
                    ' heading minus that angle. Beyond that range, the offset is measured from the
                    ' car's third point instead.
                    Dim aa As Single = Drawings(CurrentDrawingIndex).Trains(t).Reserved1
                    If aa > -15 And aa < 15 Then
                        ' 0.017453293 is pi/180 and converts degrees to radians, here and in the
                        ' other trigonometric lines.
                        vtx = px + ModelDX + 2 * Talrarel.carlength * (Math.Cos(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix - 0.017453293 * aa))
                        vty = py + ModelDY + 2 * Talrarel.carlength * (Math.Sin(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix - 0.017453293 * aa))
                    Else
                        vtx = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carx3 + ModelDX + 2 * Talrarel.carlength * (Math.Cos(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix - 0.017453293 * aa))
                        vty = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).cary3 + ModelDY + 2 * Talrarel.carlength * (Math.Sin(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix - 0.017453293 * aa))
                    End If
                    ' The target is raised half a car length above the track point.
                    vtz = pz + ModelDZ + Talrarel.carlength / 2
                End If
            Case 2 ' ohv
                If Talrarel.RunRail And UBound(RunrailTriangles) > 0 Then
                    temprot = False
                    ' The overhead eye sits 6 car lengths (20 × 0.3) behind point 3 of the car
                    ' along its heading and 6 car lengths up, looking at point 1 just above the
                    ' car. Example: a carlength of 10 and heading 0 put the eye at x - 60 and z +
                    ' 60.
                    Dim dist As Integer = 20
                    vx = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carx3 + ModelDX - (dist * Talrarel.carlength * 0.3 * Math.Cos(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix))
                    vy = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).cary3 + ModelDY - (dist * Talrarel.carlength * 0.3 * Math.Sin(Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).phix))
                    vz = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carz3 + ModelDZ + (dist * Talrarel.carlength * 0.3)
                    vtx = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carx1 + ModelDX
                    vty = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).cary1 + ModelDY
                    vtz = Drawings(CurrentDrawingIndex).Trains(t).Cars(pos).carz1 + ModelDZ + Talrarel.carlength / 20
                End If
            Case 3 ' walk thru
                temprot = False
                vx = translate3dx
                vy = translate3dy
                vz = translate3dz
                ' The target lies View3d.Max ahead along the azimuth. Zenith only raises or lowers
                ' it, so the horizontal reach stays the same as the camera tilts.
                vtx = vx + View3d.Max * Math.Cos(0.017453293 * CameraAzimuth)
                vty = vy + View3d.Max * Math.Sin(0.017453293 * CameraAzimuth)
                vtz = vz + View3d.Max * Math.Sin(0.017453293 * CameraZenith)
            Case Else
                temprot = True
                rdz = rotate3dz
                tdx = translate3dx
                tdy = translate3dy
                tdz = translate3dz
                ' The bird's-eye eye moves on a circle of radius 2 × Crscale3d in the x–z plane as
                ' phi changes, while the model turns through the world matrix. Example: Crscale3d
                ' 500 and phi 135 give an eye at (-707, 0, 707).
                vx = (2 * View3d.Crscale3d) * Math.Cos(0.017453293 * rotatePhiAngle)
                vy = 0
                vz = (2 * View3d.Crscale3d) * Math.Sin(0.017453293 * rotatePhiAngle)
                vtx = 0
                vty = 0
                vtz = 0
        End Select
        ' Z is up for every view, matching the elevation axis. The projection that follows scales
        ' the near and far planes with zoom, so Crscale3d 1000 gives 5 to 50000. Its aspect ratio
        ' uses the full form size, not the client area.
        device.Transform.View = Matrix.LookAtRH(New Vector3(vx, vy, vz), New Vector3(vtx, vty, vtz), New Vector3(0.0F, 0.0F, 1.0F))

        ' Projection: turns things in 3D view space into things in a 2D viewport
        '            - FovY is 45 degrees (in radians)
        device.Transform.Projection = Matrix.PerspectiveFovRH(45 / 180 * Math.PI,
                                                (Me.Width / Me.Height),
                                                (View3d.Crscale3d / 200), View3d.Crscale3d * 50)


        ' Only the bird's-eye view moves the model. The order is the rotations, then the
        ' translation, then vertical scaling by Reserved6 of the 3D drawing, which ScaleZNud sets
        ' and Create3dDrawing defaults to 1.
        If temprot Then
            device.Transform.World = Matrix.Identity
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationX(viewangle * Math.PI / 180))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationY(viewrotatephiangle * Math.PI / 180))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationZ(rdz * Math.PI / 180))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.Translation(tdx, tdy, tdz))
            device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.Scaling(1, 1, CType(Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved6, Single)))
        End If

        ' save the view parameters
        With View3d.ViewData(View3d.ViewType)
            ' This runs for every view type, so switching back to any view restores its last
            ' camera.
            .valid = True
            .rdx = rotate3dx
            .rdy = rotate3dy
            .rdz = rotate3dz
            .tdx = translate3dx
            .tdy = translate3dy
            .tdz = translate3dz
            .rotatePhiAngle = rotatePhiAngle
            .CameraAzimuth = CameraAzimuth
            .CameraZenith = CameraZenith
            .Crscale3d = View3d.Crscale3d
        End With
    End Sub

    ''' <summary>
    ''' Lighting is on when Reserved4 is -1 or positive. It then uses a material with white diffuse
    ''' and tan ambient, plus directional white lights chosen by LightsNud: above 0 enables slots 0
    ''' and 2, above 1 adds slot 1, and above 2 adds slot 3. It is called from OnResetDevice, from
    ''' every Render and from LightsNud_ValueChanged.
    ''' </summary>
    Private Sub SetupLights()

        If onerrflag Then On Error Resume Next

        If ((Drawings(CurrentDrawingIndex).DrawScreen.Reserved4 = -1) Or (Drawings(CurrentDrawingIndex).DrawScreen.Reserved4 > 0)) Then
            device.RenderState.Lighting = True

            ' Set up a material. Note that only one material can be used at a time.
            Dim mtrl As Material = New Material()
            ' A device holds one active material, so this one applies to every lit primitive.
            mtrl.Diffuse = Color.White
            mtrl.Ambient = Color.Tan
            device.Material = mtrl
            If LightsNud.Value > 0 Then
                device.Lights(0).Type = LightType.Directional
                device.Lights(0).Diffuse = Color.White
                device.Lights(0).Direction = New Vector3(-1, 1, -1)
                device.Lights(0).Update()
                device.Lights(0).Enabled = True
                device.Lights(2).Type = LightType.Directional
                device.Lights(2).Diffuse = Color.White
                device.Lights(2).Direction = New Vector3(1, 0, 1)
                device.Lights(2).Update()
                device.Lights(2).Enabled = True
            Else
                device.Lights(0).Enabled = False
                device.Lights(2).Enabled = True
            End If
            If LightsNud.Value > 1 Then
                device.Lights(1).Type = LightType.Directional
                device.Lights(1).Diffuse = Color.White
                device.Lights(1).Direction = New Vector3(-1, -1, -1)
                device.Lights(1).Update()
                device.Lights(1).Enabled = True
            Else
                device.Lights(1).Enabled = False
            End If
            If LightsNud.Value > 2 Then
                device.Lights(3).Type = LightType.Directional
                device.Lights(3).Diffuse = Color.White
                device.Lights(3).Direction = New Vector3(-1, -1, 1)
                device.Lights(3).Update()
                device.Lights(3).Enabled = True
            Else
                device.Lights(3).Enabled = False
            End If
            ' A grey ambient level of 50 lights every face a little, including faces turned away
            ' from all lights.
            device.RenderState.Ambient = Color.FromArgb(50, 50, 50)
        Else
            ' With lighting off, vertex colours are shown without shading.
            device.RenderState.Lighting = False
        End If

    End Sub


    ''' <summary>
    ''' Draws one frame: it merges train geometry if needed, clears, sets lights and camera, then
    ''' draws coloured triangles, lines and textured triangles. It returns at once if the form has
    ''' not started, the 3D view is off, the device is missing, there are no terrain vertices,
    ''' rendering is cancelled or another Render is running. After the scene it uses the
    ''' cooperative-level result to recover from lost and not-reset states.
    ''' </summary>
    Public Sub Render()

        ' These static locals keep their values between calls. They are the frame counter and time
        ' for the fps label, and a busy flag that stops re-entry, because the lost-device wait
        ' below pumps messages that can trigger another paint.
        Static RenderCounter As Integer
        Static oldtime As Double
        Static RenderBusy As Boolean

        If Not started Then Exit Sub
        ' Label4 appears whenever the 2D drawing has changed since the last build.
        If Talrarel.View3dChanged(CurrentDrawingIndex) Then Label4.Visible = True
        If device Is Nothing Or Talrarel.View3d = False Or TerrainVertices = 0 Or rendercancel Then Exit Sub
        If RenderBusy Then Exit Sub


        RenderBusy = True
        RenderCounter += 1
        ' The frame rate is averaged over 20 frames. Example: 20 frames in 0.5 s shows 40.0 fps.
        If RenderCounter >= 20 Then
            RenderCounter = 0
            Dim t As Double = DateAndTime.Timer
            Dim dt1 As Double = t - oldtime
            Label3.Text = "Animation Speed: " & (20 / dt1).ToString("f1") & " fps   "
            oldtime = t
        End If

        ' Display the scene
        Dim hr As Integer
        Dim i, ntv, ntvt, ti As Integer

        ' Drawing happens only while the device is usable. Otherwise hr carries the reason, and
        ' the code after the Try handles it.
        If device.CheckCooperativeLevel(hr) Then

            Try

                ' While RunrailMustUpdate is set, no frame is drawn.
                If Talrarel.RunrailMustUpdate = False Then
                    If Talrarel.RunRail AndAlso UBound(RunrailTriangles) > 0 Then
                        ' one triangle has 3 vertexes
                        ntv = TerrainVertices + UBound(RunrailTriangles) + 1
                        ' Train triangles are appended after the static vertices on every frame,
                        ' shifted into model space like the rest of the scene. Example: 3000
                        ' terrain vertices and a train array with upper bound 299 give ntv = 3300.
                        ReDim Preserve TheTriangleList(ntv - 1)
                        For i = TerrainVertices To ntv - 1
                            TheTriangleList(i).x = RunrailTriangles(i - TerrainVertices).x + ModelDX
                            TheTriangleList(i).y = RunrailTriangles(i - TerrainVertices).y + ModelDY
                            TheTriangleList(i).z = RunrailTriangles(i - TerrainVertices).z + ModelDZ
                            TheTriangleList(i).c = RunrailTriangles(i - TerrainVertices).c
                        Next i
                        TotalVertices = ntv


                        ' Running-rail lines are appended the same way, after the static line
                        ' vertices.
                        ntvt = TotalLineTerrainVertices + UBound(RunrailLines) + 1
                        ReDim Preserve TheLineList(ntvt - 1)
                        For i = TotalLineTerrainVertices To ntvt - 1
                            TheLineList(i).x = RunrailLines(i - TotalLineTerrainVertices).x + ModelDX
                            TheLineList(i).y = RunrailLines(i - TotalLineTerrainVertices).y + ModelDY
                            TheLineList(i).z = RunrailLines(i - TotalLineTerrainVertices).z + ModelDZ
                            TheLineList(i).c = RunrailLines(i - TotalLineTerrainVertices).c
                        Next i
                        TotalLineVertices = ntvt
                        ' Because the appended vertices move, the buffers are released and rebuilt
                        ' on every such frame. ResetTexture is passed through, so its value does
                        ' not change.
                        ResetData(ResetTexture)
                        OnCreateDevice(device, Nothing)
                    Else
                        ' Without trains, the draw counts fall back to the static geometry. Only
                        ' the first ntv and ntvt vertices are drawn from the existing buffers.
                        ntv = TerrainVertices
                        TotalVertices = TerrainVertices
                        ntvt = TotalLineTerrainVertices
                        TotalLineVertices = TotalLineTerrainVertices
                    End If
                    ' A background value of 0 is replaced by white, and the replacement is stored
                    ' in the drawing.
                    If Drawings(CurrentDrawingIndex).DrawScreen.Reserved2 = 0 Then Drawings(CurrentDrawingIndex).DrawScreen.Reserved2 = Color.White.ToArgb

                    ' Depth is cleared to 1.0, the far plane, so the first surface drawn at each
                    ' pixel always passes the depth test.
                    device.Clear(ClearFlags.ZBuffer Or ClearFlags.Target, Color.FromArgb(CType(Drawings(CurrentDrawingIndex).DrawScreen.Reserved2, Integer)), 1.0F, 0)
                    device.BeginScene()

                    SetupLights()
                    SetupViewMatrices()

                    ' Draw the triangles and then the lines from their vertex buffers.
                    ' The stream source is the vertex buffer and the vertex format tells
                    ' D3D what is in each vertex.
                    device.SetStreamSource(0, VertexBufferList, 0)
                    device.VertexFormat = CustomVertex.PositionNormalColored.Format
                    ' The triangle count is vertices / 3. The line count rounds down, so an odd
                    ' last vertex is ignored. Example: 7 line vertices draw 3 lines.
                    device.DrawPrimitives(PrimitiveType.TriangleList, 0, CInt(ntv / 3))
                    device.SetStreamSource(0, LineVertexList, 0)
                    device.VertexFormat = CustomVertex.PositionNormalColored.Format
                    device.DrawPrimitives(PrimitiveType.LineList, 0, CInt(Math.Floor(ntvt / 2)))

                    If TheTextures.Count > 0 Then
                        ' texture stuff
                        If ResetTexture Then
                            ' reset textures
                            DisposeTextures()
                            ' The old textures are disposed first. The rebuild reads bitmaps from
                            ' the 3D drawing, so it always reflects the latest Create3dDrawing.
                            For Each aa As Integer In TextureIndexList
                                If Drawings(CurrentDrawingIndex3D).ObjectArray(aa).bmp IsNot Nothing Then
                                    TexturesList.Add(New Texture(device, Drawings(CurrentDrawingIndex3D).ObjectArray(aa).bmp, Usage.Dynamic, Pool.Default))
                                Else
                                    TexturesList.Add(Nothing)
                                End If
                            Next aa
                            ResetTexture = False
                        End If
                        If TexturesList.Count > 0 Then
                            Try
                                device.SetStreamSource(0, TextureVertexList, 0)
                                device.VertexFormat = CustomVertex.PositionNormalTextured.Format
                                ' Each textured triangle is drawn by itself so its own texture can
                                ' be bound first. The texture comes from the clr of the triple's
                                ' first vertex.
                                For ti = 0 To TheTextures.Count - 1 Step 3
                                    If TexturesList(TheTextures(ti).clr) IsNot Nothing Then
                                        device.SetTexture(0, TexturesList(TheTextures(ti).clr))
                                        device.DrawPrimitives(PrimitiveType.TriangleList, ti, 1)
                                    End If
                                Next ti
                            Catch ex As Exception
                                ' An exception stops the rest of the textured triangles for this
                                ' frame. The message, shown only when onerrflag is off, gives the
                                ' vertex index reached.
                                If Not onerrflag Then MsgBox("Unable to define Texture: " & ti.ToString, MsgBoxStyle.OkCancel, "Talrarel Render")
                            End Try
                        End If
                    End If
                    device.EndScene()
                    device.Present()
                End If

            Catch ex As DeviceLostException
                device.CheckCooperativeLevel(hr)
            Catch ex As DeviceNotResetException
                device.CheckCooperativeLevel(hr)
            End Try
        End If
        ' Lost state: the animation timer is stopped and the form pumps messages for 3 seconds
        ' before returning. The next Render checks the device again.
        If hr = -2005530520 Then 'Lost state
            FormMain.Timer1.Enabled = False
            Dim endtime As Single = DateAndTime.Timer + 3
            Do While DateAndTime.Timer < endtime
                Application.DoEvents()
            Loop
        ElseIf hr = -2005530519 Then 'Not reset state
            ' Not-reset state: the device is reset with the same present parameters, which raises
            ' DeviceReset and so runs OnResetDevice. The timer restarts only if train 1 or train 2
            ' is moving.
            device.Reset(New PresentParameters() {presentParams})
            If Talrarel.RunRail Then
                If Drawings(CurrentDrawingIndex).Trains(1).Speed > 0 Or Drawings(CurrentDrawingIndex).Trains(2).Speed > 0 Then
                    FormMain.Timer1.Enabled = True
                End If
            End If
        End If
        ' The flag is cleared only after the recovery steps, so those steps cannot start another
        ' Render.
        RenderBusy = False

    End Sub


    Private Sub Form3d_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Makes a running Create3dDrawing stop at its next progress check.
        CancelDrawing3d = True
    End Sub


    ''' <summary>
    ''' Moves or turns the camera from the keyboard for the bird's-eye (0) and walk-through (3)
    ''' views, then renders. The animation timer is paused during the update and restored
    ''' afterwards. The step size follows zoom: dr = 100 × Crscale3d / client width, or ten times
    ''' smaller with Ctrl, and angles change by 20 degrees, or 5 with Ctrl.
    ''' </summary>
    Private Sub Form3d_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        If onerrflag Then On Error GoTo L0
        Dim dr As Single
        Dim da As Single
        Dim dtr As Single
        Dim dta As Single
        Dim spea As Single
        Dim cx As Single
        Dim errline As Integer
        '12/11/2006
        Dim timerentry As Boolean

        timerentry = FormMain.Timer1.Enabled
        FormMain.Timer1.Enabled = False

        If e.Control Then
            ' Example: Crscale3d 800 and a width of 800 give dr = 100, or 10 with Ctrl.
            dr = 10 * View3d.Crscale3d / ClientSize.Width
            spea = 5 ' angle speed
        Else
            dr = 100 * View3d.Crscale3d / ClientSize.Width
            spea = 20 ' angle speed
        End If
        cx = View3d.Crscale3d

        ' rotate the display as a function of the key pressed
        Select Case View3d.ViewType
            Case 0 ' BEV
                Select Case e.KeyCode
                    Case Keys.PageUp ' zoom out
                        ' Zoom changes the scale by dr/2 and shifts each corner by half the
                        ' change, so the view stays centred. Example: the scale goes from 800 to
                        ' 850 and each corner moves by -25.
                        View3d.Crscale3d += dr / 2
                        View3d.Cornerx3d += (cx / 2) - (View3d.Crscale3d / 2)
                        View3d.Cornery3d += (cx / 2) - (View3d.Crscale3d / 2)
                        View3d.Cornerz3d += (cx / 2) - (View3d.Crscale3d / 2)
                    Case Keys.PageDown ' zoom in
                        View3d.Crscale3d -= dr / 2
                        View3d.Cornerx3d += (cx / 2) - (View3d.Crscale3d / 2)
                        View3d.Cornery3d += (cx / 2) - (View3d.Crscale3d / 2)
                        View3d.Cornerz3d += (cx / 2) - (View3d.Crscale3d / 2)
                    Case Keys.End ' left
                        rotate3dz -= spea
                        ' Turning past ±360 degrees resets the angle to 0.
                        If rotate3dz < -360 Then rotate3dz = 0
                    Case Keys.Home ' right
                        rotate3dz += spea
                        If rotate3dz > 360 Then rotate3dz = 0
                    Case Keys.Left
                        translate3dy += dr
                    Case Keys.Up
                        translate3dx += dr
                    Case Keys.Right
                        translate3dy -= dr
                    Case Keys.Down
                        translate3dx -= dr
                    ' Phi is held between just above 90 and 224, which keeps the orbiting eye off
                    ' the vertical up axis.
                    Case Keys.Add 'move camera nearer
                        rotatePhiAngle -= spea
                        If rotatePhiAngle > 224 Then rotatePhiAngle = 224
                        If rotatePhiAngle <= 90 Then rotatePhiAngle = 90 + 0.0001
                    Case Keys.Subtract 'move camera away
                        rotatePhiAngle += spea
                        If rotatePhiAngle > 224 Then rotatePhiAngle = 224
                        If rotatePhiAngle <= 90 Then rotatePhiAngle = 90 + 0.0001
                End Select
            Case 3 ' Camera
                Select Case e.KeyCode
                    Case Keys.PageUp ' zoom out
                        ' Forward and back moves follow the azimuth by dtr = Crscale3d / width ×
                        ' ∓3 × dr. With scale 800, width 800 and dr 100, PageUp gives -300 and
                        ' PageDown +300.
                        dtr = View3d.Crscale3d / ClientSize.Width * -3 * dr
                        translate3dx = translate3dx + (dtr * Math.Cos(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy + (dtr * Math.Sin(0.017453293 * CameraAzimuth))
                    Case Keys.PageDown ' zoom in
                        dtr = View3d.Crscale3d / ClientSize.Width * 3 * dr
                        translate3dx = translate3dx + (dtr * Math.Cos(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy + (dtr * Math.Sin(0.017453293 * CameraAzimuth))
                    Case Keys.End ' left
                        CameraAzimuth -= spea
                        ' Azimuth is kept within ±360 by adding or removing one full turn.
                        If CameraAzimuth > 360 Then CameraAzimuth = CameraAzimuth - 360
                        If CameraAzimuth < -360 Then CameraAzimuth = CameraAzimuth + 360
                    Case Keys.Home ' right
                        CameraAzimuth += spea
                        If CameraAzimuth > 360 Then CameraAzimuth = CameraAzimuth - 360
                        If CameraAzimuth < -360 Then CameraAzimuth = CameraAzimuth + 360
                    Case Keys.Left
                        translate3dy += dr
                    Case Keys.Up
                        translate3dx += dr
                    Case Keys.Right
                        translate3dy -= dr
                    Case Keys.Down
                        translate3dx -= dr
                    Case Keys.Add
                        CameraZenith -= spea
                        ' Zenith is clamped to ±90 degrees, straight up or straight down.
                        If CameraZenith > 90 Then CameraZenith = 90
                        If CameraZenith < -90 Then CameraZenith = -90
                    Case Keys.Subtract
                        CameraZenith += spea
                        If CameraZenith > 90 Then CameraZenith = 90
                        If CameraZenith < -90 Then CameraZenith = -90
                End Select
        End Select

        Render()
        FormMain.Timer1.Enabled = timerentry
        Exit Sub
' Errors go to ErrorHandler, and execution then resumes at the statement after the one that
' failed.
L0:
        ErrorHandler(Err, errline, "Formmain Key Pressed")
        Resume Next

    End Sub


    ''' <summary>
    ''' Sets the controls up once. Rendering is blocked while loading, button images come from the
    ''' main form, tooltips are set, the slope list gets its four choices, and the cab checkboxes
    ''' and train controls are set from the drawing. Started3d is set last, so the resize and
    ''' light-count handlers ignore events raised while loading.
    ''' </summary>
    Private Sub Form3d_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If onerrflag Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        Me.Icon = FormMain.Icon
        rendercancel = True
        '3d for tf     
        TextFtIn1.Style = 1
        TextFtIn1.CloseNotVisible = False
        TextFtIn1.LeaveEvent = False
        TextFtIn1.EnterButton = True
        TextFtIn1.Visible = True
        ' The elevation box shows values in the drawing's units, and TextFtIn1_ValueChanged
        ' converts them back.
        TextFtIn1.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units

        FormMain.View3dToolStripMenuItem.Checked = True
        Button5.Image = FormMain.DrawToolButtons.Images(24)
        Button6.Image = FormMain.DrawToolButtons.Images(20)
        Button7.Image = FormMain.DrawToolButtons.Images(22)
        Button8.Image = FormMain.PicturesToolStripButton.Image
        Button11.Image = FormMain.PrintToolStripButton.Image

        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 1000
        toolTip1.ReshowDelay = 500
        toolTip1.ShowAlways = False
        toolTip1.SetToolTip(Button3, "Update 3d Model...")
        toolTip1.SetToolTip(Button4, "Show Layer Control...")
        toolTip1.SetToolTip(Button5, "Stop the Train")
        toolTip1.SetToolTip(Button6, "Reverse the Engine Direction")
        toolTip1.SetToolTip(Button7, "Reverse the Train Position")
        toolTip1.SetToolTip(Button8, "Save Picture...")
        toolTip1.SetToolTip(Button9, "Reset View to Defaults")
        toolTip1.SetToolTip(Button11, "Print Picture...")
        toolTip1.SetToolTip(Button12, "Terrain Color...")
        toolTip1.SetToolTip(Button13, "Background Color...")
        toolTip1.SetToolTip(Button1, "Embankment Color...")
        toolTip1.SetToolTip(RadioButton1, "Bird's Eye View")
        toolTip1.SetToolTip(RadioButton6, "Walk Through View")
        toolTip1.SetToolTip(RadioButton2, "Engineer's View from the Cab")
        toolTip1.SetToolTip(RadioButton3, "Overhead View")
        toolTip1.SetToolTip(RadioButton4, "Control Train 1")
        toolTip1.SetToolTip(RadioButton5, "Control Train 2")
        toolTip1.SetToolTip(TrackBar1, "Train Speed Control")
        toolTip1.SetToolTip(Label2, "Train Speed")
        toolTip1.SetToolTip(LightsNud, "Number of Lights")
        toolTip1.SetToolTip(TerrainCheckBox, "Auto-Embankment On/Off")
        toolTip1.SetToolTip(TrackBar2, "Engineer's View Direction")
        toolTip1.SetToolTip(RadioButton7, "Auto-Embankment Fits to Object")
        toolTip1.SetToolTip(RadioButton8, "Auto-Embankment Uses Grid")
        Button10.Image = FormMain.HelpToolStripDropDownButton1.Image
        toolTip1.SetToolTip(Button10, "Show Help...")
        SlopeLst.Enabled = False
        SlopeLst.DropDownStyle = ComboBoxStyle.DropDownList
        ' The list order matters: SlopeLst_SelectedIndexChanged stores index + 1 in Reserved3, so
        ' "Vertical" becomes "1" and "2h x 2v" becomes "4".
        SlopeLst.Items.Add("Vertical")
        SlopeLst.Items.Add("1h x 2v")
        SlopeLst.Items.Add("1h x 1v")
        SlopeLst.Items.Add("2h x 2v")

        SetForm3dToolTip()
        Setup3dMisc(CurrentDrawingIndex)
        Panel4.Top = Panel2.Height + 10
        Panel4.Left = 30
        ' A Reserved1 of 1 selects the higher cab eye (CheckBox1). Any other value selects
        ' CheckBox2.
        If Drawings(CurrentDrawingIndex).DrawScreen.Reserved1 = 1 Then
            CheckBox1.Checked = True
            CheckBox2.Checked = False
        Else
            CheckBox1.Checked = False
            CheckBox2.Checked = True
        End If
        If Talrarel.RunRail Then
            TrackBar1.Value = Drawings(CurrentDrawingIndex).Trains(1).Speed
            TrackBar2.Value = Drawings(CurrentDrawingIndex).Trains(1).Reserved1
            Panel3.Visible = True
        End If
        ' Train 1 becomes the controlled train, matching the trackbar values loaded just above.
        CurrentTrainIndex = 1
        Started3d = True
        rendercancel = False

    End Sub


    ''' <summary>
    ''' Closing never destroys the form. It turns the 3D view off, frees the buffers, textures and
    ''' device, copies the 3D settings back to the drawing the build started from, then cancels the
    ''' close and hides the form so it can be shown again.
    ''' </summary>
    Private Sub Form3d_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If onerrflag Then On Error Resume Next
        FormMain.View3dToolStripMenuItem.Checked = False
        Talrarel.View3d = False
        ResetData(True)
        DisposeTextures()

        ' Buffers and textures are released before the device they were created on.
        If Not (device Is Nothing) Then device.Dispose()
        device = Nothing

        ' restore 2d variables
        Drawings(startcurrentdrawingindex3d).DrawScreen.TerrainCheck = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck
        Drawings(startcurrentdrawingindex3d).DrawScreen.terrainGrids = Drawings(CurrentDrawingIndex3D).DrawScreen.terrainGrids
        Drawings(startcurrentdrawingindex3d).DrawScreen.Reserved3 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3
        Drawings(startcurrentdrawingindex3d).DrawScreen.BaseElevationText = Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationText

        ' BaseElevationCheck takes the terrain flag, as it does in Create3dDrawing and
        ' TerrainCheckBox, which treat the two as one setting.
        Drawings(startcurrentdrawingindex3d).DrawScreen.BaseElevationCheck = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck
        Drawings(startcurrentdrawingindex3d).DrawScreen.TerrainColor3d = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainColor3d
        Drawings(startcurrentdrawingindex3d).DrawScreen.Reserved1 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved1
        Drawings(startcurrentdrawingindex3d).DrawScreen.Reserved2 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved2
        Drawings(startcurrentdrawingindex3d).Reserved1 = Drawings(CurrentDrawingIndex3D).Reserved1

        ' A minimised form is restored before hiding, so it reappears at normal size.
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        e.Cancel = True
        Me.Hide()

    End Sub


    ' draw a box, text, outline box
    Private Sub ListBox1_DrawItem(sender As Object, e As DrawItemEventArgs) Handles ListBox1.DrawItem

        ' Owner-draws each layer row: two 17-pixel boxes on the left for wires and terrain, then
        ' the layer name on a band of the layer's colour starting at x = 36. The display index is
        ' mapped to a layer row, and that row is used for both LayerArray and Screen3d.
        Dim textwidth As Integer
        Dim n As Integer
        Dim rightedge As Integer
        Dim rec As SizeF
        If onerrflag Then On Error Resume Next
        Dim i As Integer
        Dim ndx As Integer
        ndx = CurrentDrawingIndex
        i = GetLayerRowFromDisplayIndex(Drawings(ndx).LayerArray, e.Index)
        Dim b1 As SolidBrush
        Dim b2 As SolidBrush
        b1 = New SolidBrush(Color.Yellow)
        b1.Color = Color.FromArgb(Drawings(ndx).LayerArray(i).layercolor)

        ' Draw the background and text of the item, in ListBox items using DrawItem.
        boxwidth = 17
        ' set start position, leave room for buttons
        n = 2 * boxwidth + 2

        ' draw the colors
        e.Graphics.FillRectangle(b1, CType(e.Bounds.X + n, [Single]), CType(e.Bounds.Y, [Single]), CType(e.Bounds.Width, [Single]), CType(e.Bounds.Height, [Single]))
        ' The text colour contrasts with the band. It is black when R+G+B is above 384 (200+200+50
        ' = 450, for example) and white otherwise.
        If (CInt(b1.Color.R) + CInt(b1.Color.G) + CInt(b1.Color.B)) > 3 * 128 Then
            ' The stock brushes are shared, so only b1, which is created here, is disposed.
            b2 = DirectCast(Brushes.Black, SolidBrush)
        Else
            b2 = DirectCast(Brushes.White, SolidBrush)
        End If
        e.Graphics.DrawString(Drawings(ndx).LayerArray(i).layername, e.Font, b2, n, e.Bounds.Y + 1)
        b1.Dispose()

        'draw the boxes
        Dim pnew As New Pen(Color.Black)
        pnew.Width = 0.01F
        e.Graphics.DrawRectangle(pnew, 2, e.Bounds.Y + 1, boxwidth - 3, e.Bounds.Height - 2)
        If Drawings(ndx).Screen3d(i).Wires Then
            e.Graphics.DrawString("X", e.Font, Brushes.Black, 4, e.Bounds.Y + 2)
        End If
        e.Graphics.DrawRectangle(pnew, 2 + boxwidth, e.Bounds.Y + 1, boxwidth - 3, e.Bounds.Height - 2)
        If Drawings(ndx).Screen3d(i).Terrain Then
            e.Graphics.DrawString("X", e.Font, Brushes.Black, 4 + boxwidth, e.Bounds.Y + 2)
        End If
        pnew.Dispose()

        'get the maximum width
        rec = e.Graphics.MeasureString(ListBox1.Items(ListBox1.Items.Count - 1).ToString, ListBox1.Font)
        textwidth = CInt(rec.Width)

        ' The scroll width is the width of the last item's text plus three box widths and 60
        ' pixels of margin. It is recomputed every time an item is drawn.
        rightedge = textwidth + 3 * boxwidth + 60
        ListBox1.HorizontalExtent = rightedge

    End Sub


    ''' <summary>
    ''' A click in the first box (x below 19) toggles wire display and a click in the second (x
    ''' below 36) toggles terrain, in both the 3D copy and the 2D drawing. A click on the name only
    ''' repaints. The change takes effect at the next build, so SetUpdateButton shows Label7.
    ''' </summary>
    Private Sub ListBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles ListBox1.MouseDown

        If onerrflag Then On Error Resume Next
        Dim i As Integer
        Dim ii As Integer
        i = ListBox1.IndexFromPoint(e.X, e.Y)
        ii = GetLayerRowFromDisplayIndex(Drawings(CurrentDrawingIndex3D).LayerArray, i)
        Select Case e.X
            Case Is < boxwidth + 2
                Drawings(CurrentDrawingIndex3D).Screen3d(ii).Wires = Not Drawings(CurrentDrawingIndex3D).Screen3d(ii).Wires
                Drawings(CurrentDrawingIndex).Screen3d(ii).Wires = Not Drawings(CurrentDrawingIndex).Screen3d(ii).Wires
            Case Is < 2 * boxwidth + 2
                Drawings(CurrentDrawingIndex3D).Screen3d(ii).Terrain = Not Drawings(CurrentDrawingIndex3D).Screen3d(ii).Terrain
                Drawings(CurrentDrawingIndex).Screen3d(ii).Terrain = Not Drawings(CurrentDrawingIndex).Screen3d(ii).Terrain
        End Select
        ListBox1.Refresh()
        SetUpdateButton()

    End Sub


#Region "Create3dDrawing"
    ''' <summary>
    ''' Builds all static geometry in two passes over the objects from index 10 up. Pass one copies
    ''' the included objects into drawing slot 8, shifted so the model box is centred on the origin,
    ''' and lifts any terrain grids that text objects name. Pass two turns each object into
    ''' triangles, lines or textured vertices, and a terrain mesh can then be appended. Progress and
    ''' CancelDrawing3d are checked with periodic DoEvents, and every exit goes through Label1002,
    ''' which sets the final counts.
    ''' </summary>
    Public Sub Create3dDrawing()

        If onerrflag Then On Error Resume Next
        Dim ii, jj, p As Integer
        Dim ntv, ntvt As Integer

        Dim dummy() As point3dC
        Dim L1, L2 As Integer
        Dim textureindex As Integer
        Dim timetodisplay As Single
        Dim cpuseconds As Integer
        Dim ProgressCounter As Integer
        Dim NewTerrainGrid(,) As GridPointType
        Dim ii2 As Integer
        Dim ix As Object
        Dim iy As Object

        Dim swtimer As New Stopwatch
        swtimer.Start()

        Label11.Text = "1"
        ' Single-element arrays are the empty state: later code reads an upper bound of 0 as no
        ' vertices.
        ReDim TheTriangleList(0)
        ReDim TheLineList(0)
        TheTextures.Clear() 'vb.net
        TextureIndexList.Clear() 'vb.net

        ' Rendering is blocked while the arrays are rebuilt, and Label1002 turns it back on.
        rendercancel = True
        CancelDrawing3d = False
        startcurrentdrawingindex3d = CurrentDrawingIndex
        lastCurrentDrawingIndex = CurrentDrawingIndex

        ' copy all but the moving objects  into the 3d drawing
        Dim holditemcount As Integer = Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
        ' Drawing slot 8 receives the 3D copy. SetUpdateButton and the closing code both read this
        ' index.
        CurrentDrawingIndex3D = 8
        Label7.Visible = False
        Label4.Visible = False
        Talrarel.View3dChanged(CurrentDrawingIndex) = False
        ' If the object array's upper bound is below 10, there is nothing to build. The build ends
        ' with zero terrain vertices, which Render treats as nothing to draw.
        If holditemcount < 10 Then
            TerrainVertices = 0
            GoTo Label1002
        End If
        timetodisplay = 0
        Panel4.Visible = True
        ButtonCancel.Focus()
        Me.Refresh()
        Label5.Text = "Starting..."
        Label11.Text = "0"
        Application.DoEvents()

        ' The copy gets the same bounds as the source, so object indices match between the two
        ' drawings.
        ReDim Drawings(CurrentDrawingIndex3D).ObjectArray(UBound(Drawings(CurrentDrawingIndex).ObjectArray))
        Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)

        '11/6/2013
        Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationText =
                Drawings(CurrentDrawingIndex).DrawScreen.BaseElevationText
        'test for empty
        If Drawings(CurrentDrawingIndex).DrawScreen.Reserved3 = Nothing Then Drawings(CurrentDrawingIndex).DrawScreen.Reserved3 = CType(0, String) 'vb.net
        ' Reserved3 holds the embankment mode as text. An empty value becomes "0", the grid mode
        ' tested later.
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = Drawings(CurrentDrawingIndex).DrawScreen.Reserved3
        ' Reserved6 is the vertical scale. An empty or "0" value becomes "1", so the world scaling
        ' never flattens the model to zero height.
        If Drawings(CurrentDrawingIndex).DrawScreen.Reserved6 = Nothing Or Drawings(CurrentDrawingIndex).DrawScreen.Reserved6 = "0" Then _
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved6 = "1" 'vb.net
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved6 = Drawings(CurrentDrawingIndex).DrawScreen.Reserved6
        Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck = Drawings(CurrentDrawingIndex).DrawScreen.TerrainCheck
        Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainColor3d = Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d
        Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationCheck = Drawings(CurrentDrawingIndex).DrawScreen.TerrainCheck
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved1 = Drawings(CurrentDrawingIndex).DrawScreen.Reserved1
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved2 = Drawings(CurrentDrawingIndex).DrawScreen.Reserved2
        Drawings(CurrentDrawingIndex3D).DrawScreen.terrainGrids = Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids
        Drawings(CurrentDrawingIndex3D).DrawScreen.Units = Drawings(CurrentDrawingIndex).DrawScreen.Units
        Drawings(CurrentDrawingIndex3D).Reserved1 = Drawings(CurrentDrawingIndex).Reserved1
        ' The extremes start far out of range so GetMaxDrawing3d can narrow them to the model.
        minx3d = 9999999
        maxx3d = -9999999
        miny3d = 9999999
        maxy3d = -999999
        minz3d = 9999999
        maxz3d = -9999999

        GetMaxDrawing3d(CurrentDrawingIndex, minx3d, miny3d, minz3d, maxx3d, maxy3d, maxz3d)
        ' Each offset moves the box centre to the origin. Example: x from 100 to 300 gives ModelDX
        ' = -200 and maps the model to -100..100.
        ModelDX = -(minx3d + (maxx3d - minx3d) / 2)
        ModelDY = -(miny3d + (maxy3d - miny3d) / 2)
        ModelDZ = -(minz3d + (maxz3d - minz3d) / 2)
        BaseElevationDZ = ModelDZ

        '9.6.12
        'create a new TerrainGrid by applying elevations
        Dim p0 As New ObjectType
        ' Grids are copied only when the array has more than one element.
        If Drawings(CurrentDrawingIndex).Grids IsNot Nothing Then
            If Drawings(CurrentDrawingIndex).Grids.Length > 1 Then
                'copy all of the grids
                Drawings(CurrentDrawingIndex3D).Grids = New GridType(Drawings(CurrentDrawingIndex).Grids.Length) {}
                Drawings(CurrentDrawingIndex3D).Grids = DirectCast(Drawings(CurrentDrawingIndex).Grids.Clone, GridType())
            End If
        End If
        ' copy the objects into the 3d drawing
        For ii = 10 To holditemcount
            ' An object is kept if it is kind 6 or lies on a layer that shows wires or terrain.
            ' Any other object gets kind 0 in the copy, so the second pass skips it.
            If Drawings(CurrentDrawingIndex).ObjectArray(ii).kc = 6 Or
                Drawings(CurrentDrawingIndex).Screen3d(CInt(Drawings(CurrentDrawingIndex).ObjectArray(ii).layer)).Wires Or
                Drawings(CurrentDrawingIndex).Screen3d(CInt(Drawings(CurrentDrawingIndex).ObjectArray(ii).layer)).Terrain Then
                p0 = Drawings(CurrentDrawingIndex).ObjectArray(ii)
                AddDxyToObject(p0, ModelDX, ModelDY, ModelDZ)
                Drawings(CurrentDrawingIndex3D).ObjectArray(ii) = p0
                ' A kind-6 object with a positive FontSize names a terrain grid by that number.
                ' That grid's points are cloned and lifted by ModelDZ, so they line up with the
                ' shifted objects.
                If p0.kc = 6 And p0.FontSize > 0 Then
                    ' change terrain grid
                    Dim n As Integer = CType(p0.FontSize, Integer)
                    Drawings(CurrentDrawingIndex3D).Grids(n) = Drawings(CurrentDrawingIndex).Grids(n)
                    Drawings(CurrentDrawingIndex3D).Grids(n).grid = CType(Drawings(CurrentDrawingIndex).Grids(n).grid.Clone, GridPointType(,))
                    For ix = 0 To Drawings(CurrentDrawingIndex3D).Grids(n).rows
                        For iy = 0 To Drawings(CurrentDrawingIndex3D).Grids(n).cols
                            ' NewTerrainGrid refers to the cloned array, so writing Z here changes
                            ' the 3D drawing's grid and leaves the source grid as it was.
                            NewTerrainGrid = Drawings(CurrentDrawingIndex3D).Grids(n).grid
                            L1 = CInt(ix)
                            L2 = CInt(iy)
                            NewTerrainGrid(L1, L2).Z = NewTerrainGrid(L1, L2).Z + ModelDZ
                        Next iy
                    Next ix
                End If
            Else
                Drawings(CurrentDrawingIndex3D).ObjectArray(ii).kc = 0
            End If
            ' Progress is refreshed at most every half second, and this pass covers 0–5% of the
            ' bar. A cancel sets zero vertices and jumps to the common exit.
            If timetodisplay < DateAndTime.Timer Or CancelDrawing3d Then
                If CancelDrawing3d Then
                    TerrainVertices = 0
                    Label7.Visible = True
                    GoTo Label1002
                Else
                    ProgressBar1.Value = CInt(5 * (CDbl(ii) / holditemcount))
                    Label5.Text = "Creating 3d Space...  " & CStr(ProgressBar1.Value) & "%"
                    Panel4.Refresh()
                    timetodisplay = CSng(DateAndTime.Timer + 0.5)
                End If
            End If
        Next

        ' set these so that we can draw the BEV in 2d
        minx3d = minx3d + ModelDX
        miny3d = miny3d + ModelDY
        minz3d = minz3d + ModelDZ
        maxx3d = maxx3d + ModelDX
        maxy3d = maxy3d + ModelDY
        maxz3d = maxz3d + ModelDZ

        ' After the bounds move into model space, View3d.Max becomes the largest extent on any
        ' axis, capped at 9999999. Example: extents of 200, 150 and 40 give 200, and the corners
        ' frame a 200-wide cube around the centre.
        View3d.Max = Math.Abs(maxx3d - minx3d)
        Dim t As Single = Math.Abs(maxy3d - miny3d)
        If t > View3d.Max Then View3d.Max = t
        t = Math.Abs(maxz3d - minz3d)
        If t > View3d.Max Then View3d.Max = t
        If View3d.Max > 9999999 Then View3d.Max = 9999999
        View3d.Crscale3d = View3d.Max
        View3d.Cornerx3d = minx3d + (maxx3d - minx3d) / 2 - View3d.Max / 2
        View3d.Cornery3d = miny3d + (maxy3d - miny3d) / 2 - View3d.Max / 2
        View3d.Cornerz3d = minz3d + (maxz3d - minz3d) / 2 - View3d.Max / 2

        'set up the 3d layers
        Setup3dLayers(CurrentDrawingIndex3D)

        ' The typed base elevation moves into model space by the same z shift as the objects.
        BaseElevation = CType(Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationText, Single) + ModelDZ

        ' set the base elevation, fill in terrain array
        If Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck Then
            ' In grid mode ("0"), every terrain cell starts at the sentinel just below the base.
            ' Cells still holding it when the mesh is built are recognised as having no elevation.
            If Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = "0" Then
                noelevation = CType(BaseElevation - 0.1, Single)
                For ii = 0 To TotalTerrainRows 'from X
                    For jj = 0 To TotalTerrainCols 'to Y
                        terrain3d(ii, jj) = noelevation
                    Next jj
                Next ii
            End If
        End If

        If CancelDrawing3d Then
            TerrainVertices = 0
            Label7.Visible = True
            GoTo Label1002
        End If
        Label5.Text = "Calculating..."
        Application.DoEvents()
        timetodisplay = 0
        ' terrainOffset is reset so that the first embankment style found in this pass can set it.
        terrainOffset = 0

        For ii = 10 To holditemcount
            If Drawings(CurrentDrawingIndex3D).ObjectArray(ii).kc > 0 Then
                Select Case Drawings(CurrentDrawingIndex3D).ObjectArray(ii).kc
                    Case 6 'text
                        If Drawings(CurrentDrawingIndex3D).ObjectArray(ii).text IsNot Nothing Then
                            If Drawings(CurrentDrawingIndex3D).ObjectArray(ii).text <> "" Then
                                ' figure out which table
                                ii2 = CInt(Microsoft.VisualBasic.Left(Drawings(CurrentDrawingIndex3D).ObjectArray(ii).text, 10))

                                CalcObjectTriangles(TheTriangleList, TheLineList, ii, CurrentDrawingIndex3D)
                                ' FillStyle 3 marks a rectangle. If the first object of its figure
                                ' is on a wire layer, the rectangle also becomes textured
                                ' triangles for this object's bitmap.
                                If 3 = Drawings(CurrentDrawingIndex3D).ObjectArray(ii).FillStyle Then 'rectangle
                                    L1 = GetFirstObjectInFigure(CurrentDrawingIndex3D, ii)
                                    If Drawings(CurrentDrawingIndex3D).Screen3d(CInt(Drawings(CurrentDrawingIndex3D).ObjectArray(L1).layer)).Wires Then
                                        ReDim dummy(0)
                                        ' The texture slot is this object's new position in
                                        ' TextureIndexList, and it is stored as clr in every VertX
                                        ' made for the object.
                                        TextureIndexList.Add(ii) 'vb.net
                                        textureindex = TextureIndexList.Count - 1 'vb.net
                                        CalcObjectTriangles(dummy, TheLineList, ii, CurrentDrawingIndex3D)

                                        p = 3
                                        ' With nine entries, the first six vertices form two
                                        ' triangles with texture pairs (fourth and fifth
                                        ' arguments) of (0,1),(0,0),(1,1) and (0,0),(1,0),(1,1).
                                        ' Otherwise every triple is given (0,0),(1,0),(1,1).
                                        If dummy.Length = 9 Then
                                            TheTextures.Add(New VertX(dummy(0).x, dummy(0).y, dummy(0).z, 0, 1, textureindex)) 'A
                                            TheTextures.Add(New VertX(dummy(1).x, dummy(1).y, dummy(1).z, 0, 0, textureindex)) 'A
                                            TheTextures.Add(New VertX(dummy(2).x, dummy(2).y, dummy(2).z, 1, 1, textureindex)) 'A
                                            TheTextures.Add(New VertX(dummy(p + 0).x, dummy(p + 0).y, dummy(p + 0).z, 0, 0, textureindex)) 'b
                                            TheTextures.Add(New VertX(dummy(p + 1).x, dummy(p + 1).y, dummy(p + 1).z, 1, 0, textureindex)) 'b
                                            TheTextures.Add(New VertX(dummy(p + 2).x, dummy(p + 2).y, dummy(p + 2).z, 1, 1, textureindex)) 'b
                                        Else
                                            For p = 0 To dummy.Length - 3 Step 3
                                                TheTextures.Add(New VertX(dummy(p + 0).x, dummy(p + 0).y, dummy(p + 0).z, 0, 0, textureindex)) 'b
                                                TheTextures.Add(New VertX(dummy(p + 1).x, dummy(p + 1).y, dummy(p + 1).z, 1, 0, textureindex)) 'b
                                                TheTextures.Add(New VertX(dummy(p + 2).x, dummy(p + 2).y, dummy(p + 2).z, 1, 1, textureindex)) 'b
                                            Next p
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    Case 1, 2, 3, 4
                        ' terrain offset
                        If terrainOffset = 0 Then
                            ' Only the first object whose style has FillType 4 sets terrainOffset,
                            ' and later ones leave it as it is.
                            If Drawings(CurrentDrawingIndex3D).StyleArray(CInt(Drawings(CurrentDrawingIndex3D).ObjectArray(ii).Style)).FillType = 4 Then 'embankment
                                terrainOffset = Drawings(CurrentDrawingIndex3D).StyleArray(CInt(Drawings(CurrentDrawingIndex3D).ObjectArray(ii).Style)).Offset
                            End If
                        End If
                        CalcObjectTriangles(TheTriangleList, TheLineList, ii, CurrentDrawingIndex3D)
                    Case 8 ' pictures
                        ' A picture is textured only when its layer shows wires, and each picture
                        ' gets its own TextureIndexList slot.
                        If Drawings(CurrentDrawingIndex3D).Screen3d(CInt(Drawings(CurrentDrawingIndex3D).ObjectArray(ii).layer)).Wires Then
                            TextureIndexList.Add(ii) 'vb.net
                            MakePictureTexturedVertXList(TheTextures, TextureIndexList.Count - 1, ii, CurrentDrawingIndex3D)
                        End If

                End Select
                ' This pass fills 4–98% of the bar, refreshing at most once a second with the
                ' elapsed stopwatch seconds. Example: object 500 of 1000 shows 51%.
                If timetodisplay < DateAndTime.Timer Or CancelDrawing3d Then
                    If CancelDrawing3d Then
                        TerrainVertices = 0
                        Label7.Visible = True
                        GoTo Label1002
                    Else
                        ProgressBar1.Value = CInt(4 + 94 * (CDbl(ii) / holditemcount))
                        Label5.Text = "Computing Object: " & ii.ToString & "  " & ProgressBar1.Value & "%"
                        cpuseconds = CInt(swtimer.ElapsedMilliseconds / 1000)
                        Label11.Text = "Elapsed Time: " & cpuseconds.ToString & " sec."
                        timetodisplay = CSng(DateAndTime.Timer + 1)
                        Application.DoEvents()
                    End If
                End If
            End If
        Next ii
        timetodisplay = 0

        If Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck Then
            If Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = "0" Then
                ' An upper bound of 0 is the single placeholder, so the object vertices count as
                ' zero.
                If UBound(TheTriangleList) = 0 Then
                    ntv = 0
                Else
                    ntv = UBound(TheTriangleList) + 1
                End If
                ' Each terrain cell reserves six slots (two triangles) whether or not they are
                ' filled. Example: 30 object vertices and a 10×10 grid give 30 + 600 = 630.
                TerrainVertices = ntv + (TotalTerrainRows * TotalTerrainCols * 6)
                ReDim Preserve TheTriangleList(TerrainVertices)
                Dim dx1 As Single
                Dim dy1 As Single
                Dim maxz As Single
                ' The cell size spreads View3d.Max across the grid on each axis, starting from the
                ' model minimum.
                dx1 = View3d.Max / TotalTerrainRows
                dy1 = View3d.Max / TotalTerrainCols
                ' maxz is the height span above the base used to grade the terrain colour. A zero
                ' span falls back to maxz3d and then to 1, so the colour function never gets zero.
                maxz = maxz3d - BaseElevation
                If maxz = 0 Then maxz = maxz3d
                If maxz = 0 Then maxz = 1
                For jj = 0 To TotalTerrainRows - 1 'from X
                    For ii = 0 To TotalTerrainCols - 1  'to Y
                        ' Slot of cell (jj, ii) = 6 × (jj × cols + ii) + ntv. Example: cols 10, jj
                        ' 2, ii 3 and ntv 30 give 168.
                        ntvt = 6 * (jj * TotalTerrainCols) + ii * 6 + ntv
                        ' The first triangle of the cell is skipped only when all three of its
                        ' corners still hold the sentinel, and its slots then stay zeroed.
                        ' NumericUpDown1_ValueChanged sizes terrain3d with upper bounds of rows
                        ' and cols, so the +1 indices stay in range.
                        If terrain3d(jj, ii) = noelevation And
                            terrain3d(jj, ii + 1) = noelevation And
                            terrain3d(jj + 1, ii) = noelevation Then
                            'no triangles
                        Else
                            TheTriangleList(ntvt).x = (jj * dx1) + minx3d
                            TheTriangleList(ntvt).y = (ii * dy1) + miny3d
                            TheTriangleList(ntvt).z = terrain3d(jj, ii)
                            TheTriangleList(ntvt).c = GetTerrainColor(maxz, TheTriangleList(ntvt).z, BaseElevation, False)

                            TheTriangleList(ntvt + 1).x = (jj * dx1) + minx3d
                            TheTriangleList(ntvt + 1).y = ((ii + 1) * dy1) + miny3d
                            TheTriangleList(ntvt + 1).z = terrain3d(jj, ii + 1)
                            TheTriangleList(ntvt + 1).c = GetTerrainColor(maxz, TheTriangleList(ntvt + 1).z, BaseElevation, False)

                            TheTriangleList(ntvt + 2).x = ((jj + 1) * dx1) + minx3d
                            TheTriangleList(ntvt + 2).y = (ii * dy1) + miny3d
                            TheTriangleList(ntvt + 2).z = terrain3d(jj + 1, ii)
                            TheTriangleList(ntvt + 2).c = GetTerrainColor(maxz, TheTriangleList(ntvt + 2).z, BaseElevation, False)
                        End If

                        ' The second triangle uses the cell's far corner and has the same
                        ' all-sentinel skip.
                        If terrain3d(jj, ii + 1) = noelevation And
                            terrain3d(jj + 1, ii + 1) = noelevation And
                            terrain3d(jj + 1, ii) = noelevation Then
                            'no triangles
                        Else
                            TheTriangleList(ntvt + 3).x = (jj * dx1) + minx3d
                            TheTriangleList(ntvt + 3).y = ((ii + 1) * dy1) + miny3d
                            TheTriangleList(ntvt + 3).z = terrain3d(jj, ii + 1)
                            TheTriangleList(ntvt + 3).c = GetTerrainColor(maxz, TheTriangleList(ntvt + 3).z, BaseElevation, False)

                            TheTriangleList(ntvt + 4).x = ((jj + 1) * dx1) + minx3d
                            TheTriangleList(ntvt + 4).y = ((ii + 1) * dy1) + miny3d
                            TheTriangleList(ntvt + 4).z = terrain3d(jj + 1, ii + 1)
                            TheTriangleList(ntvt + 4).c = GetTerrainColor(maxz, TheTriangleList(ntvt + 4).z, BaseElevation, False)

                            TheTriangleList(ntvt + 5).x = ((jj + 1) * dx1) + minx3d
                            TheTriangleList(ntvt + 5).y = (ii * dy1) + miny3d
                            TheTriangleList(ntvt + 5).z = terrain3d(jj + 1, ii)
                            TheTriangleList(ntvt + 5).c = GetTerrainColor(maxz, TheTriangleList(ntvt + 5).z, BaseElevation, False)

                        End If
                    Next ii
                    ' Progress and cancel are checked once per grid row. A cancel leaves the loop
                    ' with zero terrain vertices.
                    If timetodisplay < DateAndTime.Timer Or CancelDrawing3d Then
                        Application.DoEvents()
                        If CancelDrawing3d Then
                            TerrainVertices = 0
                            Label7.Visible = True
                            Exit For
                        Else
                            ProgressBar1.Value = 99
                            Label5.Text = "Creating 3d Terrain...  " & CStr(ProgressBar1.Value) & "%"
                            Panel4.Refresh()
                            ProgressCounter = CInt(TotalTerrainRows / 10)
                            If ProgressCounter < 2 Then ProgressCounter = 2
                            timetodisplay = CSng(DateAndTime.Timer + 0.5)
                        End If
                    End If
                Next jj
            Else
                ' Embankment modes other than grid, and builds with terrain off, use the array
                ' length as the vertex count.
                TerrainVertices = TheTriangleList.Length
            End If
        Else
            TerrainVertices = TheTriangleList.Length
        End If

' Common exit. The array is resized to an upper bound of TerrainVertices, and TotalVertices is set
' to match; a cancelled or empty build leaves both at 0.
Label1002:
        ReDim Preserve TheTriangleList(TerrainVertices)
        TotalVertices = TerrainVertices

        ' An upper bound of 0 is the empty placeholder. Otherwise every entry counts, and the
        ' total becomes the static base after which running-rail lines are appended.
        If UBound(TheLineList) = 0 Then
            TotalLineVertices = 0
            TotalLineTerrainVertices = 0
        Else
            TotalLineVertices = UBound(TheLineList) + 1
            TotalLineTerrainVertices = TotalLineVertices
        End If
        Panel4.Visible = False
        Label4.Visible = False
        rendercancel = False
        ' Clearing this flag lets Render draw frames again.
        Talrarel.RunrailMustUpdate = False

        ' A pending default-view request resets the camera for the current type and flags textures
        ' for rebuild.
        If ResetDefault3dView = True And CancelCreate3dDrawing = False Then
            ResetDefault3dView = False
            ResetTexture = True
            Initialize3dView(View3d.ViewType)
        End If

        swtimer.Stop()
        cpuseconds = CInt(swtimer.ElapsedMilliseconds / 1000)
        ' The Polygons figure shows TotalVertices, which is a vertex count.
        Label12.Text = "Regen: " & cpuseconds.ToString & " sec.   Polygons: " & TotalVertices.ToString

    End Sub
#End Region

    ''' <summary>
    ''' Stores the terrain switch in both drawings, with BaseElevationCheck treated as the same
    ''' flag. The grid, slope, elevation and embankment-mode controls are enabled only while it is
    ''' on, and the handler does nothing while cancel3dupdate is set.
    ''' </summary>
    Private Sub TerrainCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles TerrainCheckBox.CheckedChanged

        If onerrflag Then On Error Resume Next
        If cancel3dupdate Then Exit Sub

        Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck = TerrainCheckBox.Checked
        ' save in 2d
        Drawings(CurrentDrawingIndex).DrawScreen.TerrainCheck = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck
        Drawings(CurrentDrawingIndex).DrawScreen.BaseElevationCheck = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck
        If Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainCheck Then
            NumericUpDown1.Enabled = True
            SlopeLst.Enabled = True
            Label1.Enabled = True
            TextFtIn1.Enabled = True
            RadioButton7.Enabled = True
            RadioButton8.Enabled = True
        Else
            NumericUpDown1.Enabled = False
            SlopeLst.Enabled = False
            Label1.Enabled = False
            TextFtIn1.Enabled = False
            RadioButton7.Enabled = False
            RadioButton8.Enabled = False
        End If
        cancelsetup = True
        SetUpdateButton()
        cancelsetup = False

    End Sub

    ''' <summary>
    ''' Rebuilds the model on request with the animation timer paused. Unless the build was
    ''' cancelled, it then replaces the buffers and redraws; a cancelled build only clears the flag.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        If onerrflag Then On Error Resume Next
        Dim TimerEntry As Boolean
        TimerEntry = FormMain.Timer1.Enabled
        If FormMain.Timer1.Enabled = True Then FormMain.Timer1.Enabled = False
        If Label7.Visible = True Then Label7.Visible = False
        CancelDrawing3d = False
        Create3dDrawing()

        If CancelDrawing3d Then
            CancelDrawing3d = False
        Else
            ResetData(True)
            OnCreateDevice(device, Nothing)
            Render()
            ' Without textures, changing the width by one pixel and back raises the resize events,
            ' which flags textures and refreshes the window.
            If TheTextures.Count = 0 Then
                Me.Width = Me.Width - 1
                Me.Width = Me.Width + 1
            End If
        End If
        FormMain.Timer1.Enabled = TimerEntry

    End Sub


    ''' <summary>
    ''' Sets the terrain grid to N×N cells and reallocates terrain3d with bounds 0..N, discarding
    ''' earlier heights. The value is kept in both drawings, and the static flag blocks re-entry.
    ''' </summary>
    Public Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged

        If onerrflag Then On Error Resume Next
        Static RunNumerics1 As Boolean
        If RunNumerics1 Or cancel3dupdate Then Exit Sub
        RunNumerics1 = True

        TotalTerrainRows = Convert.ToInt32(NumericUpDown1.Value)
        TotalTerrainCols = Convert.ToInt32(NumericUpDown1.Value)
        ReDim terrain3d(TotalTerrainRows, TotalTerrainCols)
        Drawings(CurrentDrawingIndex3D).DrawScreen.terrainGrids =
             Convert.ToInt32(NumericUpDown1.Value)
        'save the terrain rows in the 2d drawing
        Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids = Drawings(CurrentDrawingIndex3D).DrawScreen.terrainGrids
        cancelsetup = True
        SetUpdateButton()
        cancelsetup = False
        RunNumerics1 = False

    End Sub


    ''' <summary>
    ''' Shows Label7 only while the 3D view is on and a build has set CurrentDrawingIndex3D.
    ''' </summary>
    Private Sub SetUpdateButton()

        If Talrarel.View3d AndAlso CurrentDrawingIndex3D > 0 Then Label7.Visible = True

    End Sub


    ''' <summary>
    ''' Opens the layer panel directly below Button4. Moving the mouse over Panel2, Button3 or the
    ''' form hides it.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        If onerrflag Then On Error Resume Next
        Panel1.Top = Button4.Top + Button4.Height
        Panel1.Left = Button4.Left
        Panel1.BringToFront()
        Panel1.Visible = True

    End Sub


    Private Sub Panel2_MouseMove(sender As Object, e As MouseEventArgs) Handles Panel2.MouseMove

        If onerrflag Then On Error Resume Next
        If Panel1.Visible = True Then Panel1.Visible = False

    End Sub


    ''' <summary>
    ''' Switches between bird's-eye (0), cab (1), overhead (2) and walk-through (3). Setting the
    ''' other radio buttons' Checked raises this handler again, and the static RunCheck makes those
    ''' nested calls do nothing. Cab-only controls are enabled for the cab view. The saved camera
    ''' for the new type is restored, or defaults are set if none was saved.
    ''' </summary>
    Private Sub RadioButtons_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton6.CheckedChanged

        If onerrflag Then On Error Resume Next
        If Not (started) Then Exit Sub
        Static RunCheck As Boolean = False
        If Not RunCheck Then
            RunCheck = True

            SetForm3dToolTip()
            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
            TrackBar2.Enabled = False

            ' Find name of control
            Select Case CType(sender, RadioButton).Name
                Case "RadioButton1" ' BEV
                    View3d.ViewType = 0
                    RadioButton2.Checked = False
                    RadioButton3.Checked = False
                Case "RadioButton6" ' WLK
                    View3d.ViewType = 3
                    RadioButton2.Checked = False
                    RadioButton3.Checked = False
                Case "RadioButton2" ' CAB
                    View3d.ViewType = 1
                    RadioButton1.Checked = False
                    RadioButton6.Checked = False
                    CheckBox1.Enabled = True
                    CheckBox2.Enabled = True
                    TrackBar2.Enabled = True
                Case "RadioButton3" ' OHV
                    View3d.ViewType = 2
                    RadioButton1.Checked = False
                    RadioButton6.Checked = False
            End Select
            ' A ViewData entry becomes valid once SetupViewMatrices has rendered that view.
            With View3d.ViewData(View3d.ViewType)
                If .valid Then
                    device.Transform.World = Matrix.Identity
                    device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationX(0.0F))
                    device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationY(0.0F))
                    device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.RotationZ(0.0F))
                    device.Transform.World = Matrix.Multiply(device.Transform.World, Matrix.Translation(0.0F, 0.0F, 0.0F))
                    rotate3dx = .rdx
                    rotate3dy = .rdy
                    rotate3dz = .rdz
                    translate3dx = .tdx
                    translate3dy = .tdy
                    translate3dz = .tdz
                    rotatePhiAngle = .rotatePhiAngle
                    CameraAzimuth = .CameraAzimuth
                    CameraZenith = .CameraZenith
                    View3d.Crscale3d = .Crscale3d
                Else
                    Initialize3dView(View3d.ViewType)
                End If
            End With
            Render()
            RunCheck = False
        End If

    End Sub


    ''' <summary>
    ''' Mouse instructions appear only for the bird's-eye and walk-through views, the only views the
    ''' mouse handlers move.
    ''' </summary>
    Private Sub SetForm3dToolTip()

        If onerrflag Then On Error Resume Next
        ' set up the tooltip
        Select Case View3d.ViewType
            Case 0, 3
                toolTip1.SetToolTip(Me, "Drag the Mouse to Change the View:" & Chr(13) &
                    "   - Drag Left Button to Rotate Left/Right, Up/Down" & Chr(13) &
                    "   - Drag Center Button to Move Up/Down, Right/Left" & Chr(13) &
                    "   - Drag Right Button to Move Right/Left, Forward/Back" & Chr(13) &
                    "   - Scroll Mouse Wheel to Zoom Forward/Back" & Chr(13) &
                    "   - Shift+ Mouse Button to Move Slow 20%")
            Case Else
                toolTip1.SetToolTip(Me, "")
        End Select

    End Sub


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        If onerrflag Then On Error Resume Next
        ' Create3dDrawing checks this flag at its progress points, and DoEvents lets waiting input
        ' run.
        CancelDrawing3d = True

        Application.DoEvents()
    End Sub


    Private Sub Button3_MouseMove(sender As Object, e As MouseEventArgs) Handles Button3.MouseMove

        If onerrflag Then On Error Resume Next
        If Panel1.Visible = True Then Panel1.Visible = False

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

        If onerrflag Then On Error Resume Next
        ZeroTrain(CurrentTrainIndex, CurrentDrawingIndex)

    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click

        If onerrflag Then On Error Resume Next
        RunrailOptions(4, CurrentTrainIndex)

    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        If onerrflag Then On Error Resume Next
        RunrailOptions(3, CurrentTrainIndex)
        Render()

    End Sub

    ''' <summary>
    ''' Starts a drag by recording the anchor point and modifier state for the mouse-move handler.
    ''' It moves focus off NumericUpDown1 and hides Label7.
    ''' </summary>
    Private Sub Form3d_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

        If onerrflag Then On Error Resume Next
        Me.Focus()
        If NumericUpDown1.Focused Then Button9.Focus()
        Mousedown3d = 1
        Mousedown3dx = e.X
        Mousedown3dy = e.Y
        ' 65536, 131072 and 196608 are the Keys.Shift, Keys.Control and Shift+Control modifier
        ' values. Only Shift (1) changes the drag speed.
        Select Case sender.ModifierKeys
            Case 65536
                MouseDownShift3d = 1
            Case 131072
                MouseDownShift3d = 2
            Case 196608
                MouseDownShift3d = 3
            Case Else
                MouseDownShift3d = 0
        End Select
        If Label7.Visible Then Label7.Visible = False

    End Sub


    ''' <summary>
    ''' Zooms the bird's-eye view or moves the walk-through camera along its azimuth. The step is
    ''' Delta × wheel scroll lines / 120, times 0.2 with Shift, rounded by CInt.
    ''' </summary>
    Private Sub Form3d_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel

        If onerrflag Then On Error Resume Next
        Me.Focus()

        Dim dr As Single
        Dim mindr As Integer
        Dim Shift3d As Double
        Select Case CType(sender.ModifierKeys, Integer)
            Case 65536
                Shift3d = 0.2
            Case Else
                Shift3d = 1
        End Select
        ' Example: one notch (120) with 3 lines gives 3, and with Shift 0.6 rounds to 1.
        mindr = CInt(Shift3d * e.Delta * SystemInformation.MouseWheelScrollLines() / 120)  ' degrees
        Select Case View3d.ViewType
            Case 0
                dr = View3d.Crscale3d
                ' Each step shrinks the scale by 1/25. Example: 3 steps turn 1000 into 880, and
                ' the corners move by 60 to stay centred. Negative deltas enlarge it.
                View3d.Crscale3d = View3d.Crscale3d + (View3d.Crscale3d * mindr) / -25
                View3d.Cornerx3d += (dr / 2) - (View3d.Crscale3d / 2)
                View3d.Cornery3d += (dr / 2) - (View3d.Crscale3d / 2)
                View3d.Cornerz3d += (dr / 2) - (View3d.Crscale3d / 2)
            Case 3 ' Camera
                ' The camera moves Crscale3d / width × -3 × steps along its view direction.
                ' Example: scale 800, width 800 and 3 steps give -9.
                dr = View3d.Crscale3d / ClientSize.Width * -3 * mindr
                translate3dx = translate3dx + (dr * Math.Cos(0.017453293 * CameraAzimuth))
                translate3dy = translate3dy + (dr * Math.Sin(0.017453293 * CameraAzimuth))
        End Select
        Render()

    End Sub


    ''' <summary>
    ''' Applies the drag since the previous move event to the camera globals, at 20% when Shift was
    ''' held at mouse-down. The left button turns, the middle button moves vertically and sideways,
    ''' and any other button moves forward, back and sideways. Cab and overhead views ignore drags.
    ''' </summary>
    Private Sub Form3d_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        If onerrflag Then On Error Resume Next
        If Panel1.Visible = True Then Panel1.Visible = False
        If Mousedown3d = 0 Or device Is Nothing Then Exit Sub
        Dim dx As Single = CheckZero(e.X - Mousedown3dx)
        Dim dy As Single = CheckZero(e.Y - Mousedown3dy)
        Dim dr As Single
        Dim cc As Double
        cc = 1
        If MouseDownShift3d = 1 Then cc = 0.2

        Select Case e.Button
            Case MouseButtons.Left
                Select Case View3d.ViewType
                    Case 3 ' Camera
                        ' The walk-through camera turns half a degree per pixel. Example: a
                        ' 40-pixel drag to the right lowers azimuth by 20.
                        CameraAzimuth = CameraAzimuth - (cc * 0.5 * dx)
                        If CameraAzimuth > 360 Then CameraAzimuth -= 360
                        If CameraAzimuth < -360 Then CameraAzimuth += 360
                        CameraZenith -= (cc * 0.5 * dy)
                        If CameraZenith > 90 Then CameraZenith = 90
                        If CameraZenith < -90 Then CameraZenith = -90
                    Case 0 ' rotate bev
                        ' The bird's-eye turn per pixel is 0.3 × Crscale3d / View3d.Max, clamped
                        ' to 0.01..1, so a zoomed-in view turns more finely. Example: a scale of
                        ' half of Max gives 0.15 degrees per pixel.
                        dr = CSng((cc * 0.3 * View3d.Crscale3d) / View3d.Max)
                        If dr < 0.01 Then dr = 0.01
                        If dr > 1 Then dr = 1
                        rotatePhiAngle -= (dy * dr)
                        If rotatePhiAngle > 224 Then rotatePhiAngle = 224
                        If rotatePhiAngle <= 90 Then rotatePhiAngle = 90 + 0.0001
                        rotate3dz += (dx * dr)
                        If rotate3dz > 360 Then rotate3dz = 0
                        If rotate3dz < -360 Then rotate3dz = 0
                    Case 1 'cab
                    Case 2 'ohv
                End Select
            Case MouseButtons.Middle
                ' The pan step per pixel is Crscale3d / client width, so a drag across the whole
                ' width moves one view width.
                dr = CSng(cc * View3d.Crscale3d / ClientSize.Width)
                Select Case View3d.ViewType
                    Case 3 'camera
                        translate3dz = translate3dz + dy * View3d.Crscale3d / ClientSize.Width
                        ' Sideways motion uses the azimuth plus 90 degrees, at right angles to the
                        ' view direction.
                        translate3dx = translate3dx + (dx * dr * Math.Cos(0.017453293 * (CameraAzimuth + 90)))
                        translate3dy = translate3dy + (dx * dr * Math.Sin(0.017453293 * (CameraAzimuth + 90)))
                    Case 0 ' rotate bev
                        translate3dz = translate3dz - dy * View3d.Crscale3d / ClientSize.Width
                        translate3dx = translate3dx - (dx * dr * Math.Sin(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy - (dx * dr * Math.Cos(0.017453293 * CameraAzimuth))
                    Case 1 'cab
                    Case 2 'ohv
                End Select
            Case Else
                dr = CSng(cc * View3d.Crscale3d / ClientSize.Width)
                Select Case View3d.ViewType
                    Case 3 'camera
                        translate3dx = translate3dx + (dy * dr * Math.Cos(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy + (dy * dr * Math.Sin(0.017453293 * CameraAzimuth))
                        translate3dx = translate3dx + (dx * dr * Math.Cos(0.017453293 * (CameraAzimuth + 90)))
                        translate3dy = translate3dy + (dx * dr * Math.Sin(0.017453293 * (CameraAzimuth + 90)))
                    Case 0 ' rotate bev
                        translate3dx = translate3dx - (dy * dr * Math.Cos(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy - (dy * dr * Math.Sin(0.017453293 * CameraAzimuth))
                        translate3dx = translate3dx - (dx * dr * Math.Sin(0.017453293 * CameraAzimuth))
                        translate3dy = translate3dy - (dx * dr * Math.Cos(0.017453293 * CameraAzimuth))
                End Select
        End Select
        ' The anchor moves to the current point, so the next event sees only new movement.
        Mousedown3dx = e.X
        Mousedown3dy = e.Y
        Render()

    End Sub


    Private Sub Form3d_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        If onerrflag Then On Error Resume Next
        Mousedown3d = 0

    End Sub


    Private Sub Form3d_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        If onerrflag Then On Error Resume Next
        If Not (Started3d) Then Exit Sub
        ' Only flags the textures. The buffers are rebuilt in ResizeEnd or SizeChanged.
        ResetTexture = True

    End Sub


    Private Sub Form3d_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

        If onerrflag Then On Error Resume Next
        If Not (Started3d) Then Exit Sub
        ' Buffers and textures are rebuilt once the user finishes dragging the border.
        ResetData(True)
        OnCreateDevice(device, Nothing)
        Render()

    End Sub


    ''' <summary>
    ''' Selects train 1 or train 2 with the timer paused. A train whose CurrentX and CurrentY are
    ''' both 0 is treated as not placed and is refused. The trackbars take the chosen train's speed
    ''' and look direction.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged, RadioButton5.CheckedChanged

        If onerrflag Then On Error Resume Next
        If Not (started) Then Exit Sub
        Dim TimerEntry As Boolean
        TimerEntry = FormMain.Timer1.Enabled
        FormMain.Timer1.Enabled = False
        If RadioButton4.Checked Then
            If Drawings(CurrentDrawingIndex).Trains(1).CurrentX = 0 And Drawings(CurrentDrawingIndex).Trains(1).CurrentY = 0 Then
                Beep()
                MsgBox("Train 1 has not been Placed on the Track.", MsgBoxStyle.Information, "3d Train Select")
                FormMain.Timer1.Enabled = TimerEntry
                Exit Sub
            End If
            CurrentTrainIndex = 1
            TrackBar1.Value = Drawings(CurrentDrawingIndex).Trains(1).Speed
            TrackBar2.Value = Drawings(CurrentDrawingIndex).Trains(1).Reserved1
        Else
            If Drawings(CurrentDrawingIndex).Trains(2).CurrentX = 0 And Drawings(CurrentDrawingIndex).Trains(2).CurrentY = 0 Then
                Beep()
                MsgBox("Train 2 has not been Placed on the Track.", MsgBoxStyle.Information, "3d Train Select")
                FormMain.Timer1.Enabled = TimerEntry
                Exit Sub
            End If
            CurrentTrainIndex = 2
            TrackBar1.Value = Drawings(CurrentDrawingIndex).Trains(2).Speed
            TrackBar2.Value = Drawings(CurrentDrawingIndex).Trains(2).Reserved1
        End If
        Render()
        FormMain.Timer1.Enabled = TimerEntry

    End Sub


    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click

        If onerrflag Then On Error Resume Next
        Initialize3dView(View3d.ViewType)
        'added this 6.16.09
        Render()

    End Sub


    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        ShowTalrarelHelp(994)
    End Sub


    Private Sub TrackBar1_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar1.ValueChanged

        If onerrflag Then On Error Resume Next

        Label2.Text = Str(TrackBar1.Value)
    End Sub


    Private Sub TrackBar1_Scroll(sender As Object, e As EventArgs) Handles TrackBar1.Scroll

        If onerrflag Then On Error Resume Next

        Dim a As Integer

        ' Changed in v10.2.1
        a = CInt((90 - TrackBar1.Value))
        ' The main form's speed control runs inverted: a = 90 - value, clamped to 0..90. Example:
        ' 30 gives 60, and any value above 90 gives 0.
        If a > 90 Then a = 90
        If a < 0 Then a = 0

        If RadioButton4.Checked Then
            FormMain.Speed.Value = a
            ScrollTrainSpeed(TrackBar1.Value, CurrentDrawingIndex, 1, True, False)
        Else
            FormMain.Speed2.Value = a
            ScrollTrainSpeed(TrackBar1.Value, CurrentDrawingIndex, 2, True, False)
        End If
        ' Focus moves to the label, so later keys go to the label instead of the trackbar.
        Label2.Focus()

    End Sub


    Private Sub LightsNud_ValueChanged(sender As Object, e As EventArgs) Handles LightsNud.ValueChanged

        If onerrflag Then On Error Resume Next

        If Not (Started3d) Then Exit Sub
        ' Stored negative values are reset to 0 before the count is written. Because SetupLights
        ' lights only for -1 or positive values, a count of 0 turns lighting off.
        If Drawings(CurrentDrawingIndex).DrawScreen.Reserved4 < 0 Then Drawings(CurrentDrawingIndex).DrawScreen.Reserved4 = 0 'to fix any old bug
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved4 = Convert.ToInt32(LightsNud.Value)
        SetupLights()
        Render()

    End Sub


    Private Sub TrackBar2_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar2.ValueChanged

        If onerrflag Then On Error Resume Next

        ' The look direction in degrees for the cab camera, which SetupViewMatrices reads through
        ' this train's Reserved1.
        Drawings(CurrentDrawingIndex).Trains(CurrentTrainIndex).Reserved1 = TrackBar2.Value
        Label9.Text = CType(Drawings(CurrentDrawingIndex).Trains(CurrentTrainIndex).Reserved1, String)

    End Sub


    Private Sub TrackBar2_Scroll(sender As Object, e As EventArgs) Handles TrackBar2.Scroll

        If onerrflag Then On Error Resume Next
        ' Redraws on scroll, so the cab view turns as the slider moves.
        Render()
        Label2.Focus()

    End Sub


    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click

        ' SavePictureDialogType is set before the dialog is created. The Finally block disposes
        ' the dialog even if ShowDialog throws.
        SavePictureDialogType = 1
        Dim SavePicture1 As SavePicture2 = New SavePicture2(SaveType, SetSize, SaveSize)
        Try
            SavePicture1.ShowDialog()
        Finally
            If Not (SavePicture1 Is Nothing) Then
                CType(SavePicture1, IDisposable).Dispose()
            End If
        End Try

    End Sub


    Private Sub ScaleZNud_ValueChanged(sender As Object, e As EventArgs) Handles ScaleZNud.ValueChanged

        If onerrflag Then On Error Resume Next
        If Not (Started3d) Then Exit Sub
        ' The vertical scale is stored as text in Reserved6 of both drawings. SetupViewMatrices
        ' reads the 3D copy when scaling the bird's-eye world.
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved6 = CType(ScaleZNud.Value, String)
        ' save in 2d
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved6 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved6
        SetUpdateButton()

    End Sub

    Private Sub RadioButton7_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton7.CheckedChanged, RadioButton8.CheckedChanged

        ' Embankment mode is "2" when RadioButton7 (fit to object) is checked and "0" (grid, the
        ' only mode that builds the terrain mesh) otherwise. It is stored in both drawings before
        ' SetupEmbankmentType runs.
        If RadioButton7.Checked Then
            Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = CStr(2)
        Else
            Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = CStr(0)
        End If
        '11/6/2013
        'save in 2d
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved3 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3
        SetupEmbankmentType()
        cancelsetup = True
        SetUpdateButton()
        cancelsetup = False

    End Sub


    ''' <summary>
    ''' Embankment colour is kept in the drawings' Reserved1, and a GetColor result of 1 is treated
    ''' as no choice. The colour applies at the next build, so only Label7 is shown.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'embankment color
        Dim oldc As Integer = Drawings(CurrentDrawingIndex3D).Reserved1
        Dim c As Integer
        c = GetColor(oldc)
        If c <> 1 Then
            Drawings(CurrentDrawingIndex).Reserved1 = c
            Drawings(CurrentDrawingIndex3D).Reserved1 = c
            Button1.BackColor = Color.FromArgb(c)
            If cancel3dupdate Then Exit Sub
            cancelsetup = True
            SetUpdateButton()
            cancelsetup = False
            Button9.Focus()
        End If

    End Sub


    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click

        Try
            Dim PrintDialog1 As New PrintDialog()
            'Added this Bitmap code 1/7/2011
            ' Create a bitmap and draw into it.
            Using bmp As New Bitmap(Me.Width, Me.Height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.CopyFromScreen(Me.Left, Me.Top, 0, 0, bmp.Size)
                    ' The border is half the width difference, and the title height is what is
                    ' left above the client area. Example: a 816×639 form with an 800×600 client
                    ' gives a border of 8 and a title of 31.
                    Dim border_width As Integer = CInt((Me.Width - Me.ClientSize.Width) / 2)
                    Dim title_height As Integer = Me.Height - (Me.ClientSize.Height + border_width)
                    Dim NewTop As Integer
                    If Panel3.Visible Then
                        NewTop = Me.Panel3.Height
                    Else
                        NewTop = 0
                    End If
                    ' The crop starts below Panel2, and also below Panel3 when it is visible.
                    NewTop = title_height + Me.Panel2.Height + NewTop
                    Dim srcRect As New Rectangle(border_width, NewTop, ClientSize.Width, Me.ClientSize.Height - Panel2.Height)
                    Dim destRect As New Rectangle(0, 0, ClientSize.Width, Me.ClientSize.Height - Panel2.Height)
                    Using b As New Bitmap(ClientSize.Width, Me.ClientSize.Height - Panel2.Height), t As Graphics = Graphics.FromImage(b)
                        t.DrawImage(bmp, destRect, srcRect, GraphicsUnit.Pixel)
                        ' A clone is kept because b is disposed when its Using block ends.
                        PrintPicture = CType(b.Clone(), Bitmap)
                    End Using
                End Using
            End Using

            ' OnPrintPage draws PrintPicture for each page. The dialog edits a copy of the
            ' document's printer settings, which are copied back before printing.
            Dim pd1 As New Drawing.Printing.PrintDocument
            AddHandler pd1.PrintPage, AddressOf OnPrintPage
            PrintDialog1.PrinterSettings = pd1.PrinterSettings
            If PrintDialog1.ShowDialog() = DialogResult.OK Then
                pd1.PrinterSettings = PrintDialog1.PrinterSettings
                pd1.Print()
            End If
        Catch ex As Exception
            MsgBox("Printer Setup Problem" & Chr(13) & ex.Message, MsgBoxStyle.Exclamation, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Fits PrintPicture to the page while keeping its aspect ratio, centred along the axis that
    ''' has spare room. Example: an 800×600 picture on 850×1100 bounds is limited by width and drawn
    ''' at 850×638, starting 231 down.
    ''' </summary>
    Private Sub OnPrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)

        If onerrflag Then On Error Resume Next
        Dim picHeight As Integer
        Dim picWidth As Integer
        Dim picLeft As Integer
        Dim picTop As Integer
        Dim bounds As RectangleF = e.Graphics.VisibleClipBounds
        ' libgdiplus (Mono) gives a printer page no visible clip bounds, so there the page bounds stand in.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then bounds = e.PageBounds
        Dim aspect1 As Single = PrintPicture.Width / PrintPicture.Height
        Dim aspect2 As Single =
                CType(bounds.Width, Single) /
                CType(bounds.Height, Single)
        If aspect1 > aspect2 Then
            picWidth = CType(bounds.Width, Int32)
            picHeight = CType(picWidth / aspect1, Int32)
            picTop = CInt((bounds.Height / 2) - (picHeight / 2))
        Else
            picHeight = CType(bounds.Height, Int32)
            picWidth = CType(picHeight * aspect1, Int32)
            picLeft = CType((bounds.Width / 2) - (picWidth / 2), Int32)
        End If
        e.Graphics.DrawImage(PrintPicture, picLeft, picTop, picWidth, picHeight)

    End Sub


    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

        ' The two boxes mirror each other. Setting CheckBox2 raises its handler, which sets
        ' CheckBox1 to the value it already has, so no further change event follows. Reserved1 is
        ' 1 for the high cab eye and 2 for the low one.
        CheckBox2.Checked = Not CheckBox1.Checked
        If CheckBox1.Checked Then
            Drawings(CurrentDrawingIndex).DrawScreen.Reserved1 = 1
        Else
            Drawings(CurrentDrawingIndex).DrawScreen.Reserved1 = 2
        End If
        Render()

    End Sub


    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        CheckBox1.Checked = Not CheckBox2.Checked
        If CheckBox1.Checked Then
            Drawings(CurrentDrawingIndex).DrawScreen.Reserved1 = 1
        Else
            Drawings(CurrentDrawingIndex).DrawScreen.Reserved1 = 2
        End If
        Render()

    End Sub


    ''' <summary>
    ''' Terrain colour is stored in both drawings, and a GetColor result of 1 is treated as no
    ''' choice. The colour applies at the next build, since the mesh colours are baked in by
    ''' Create3dDrawing.
    ''' </summary>
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        'terrain color
        Dim oldc As Integer = Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainColor3d
        Dim c As Integer
        c = GetColor(oldc)
        If c <> 1 Then
            Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d = c
            Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainColor3d = c
            Button12.BackColor = Color.FromArgb(c)
            If cancel3dupdate Then Exit Sub
            cancelsetup = True
            SetUpdateButton()
            cancelsetup = False
            Button9.Focus()
        End If

    End Sub


    ''' <summary>
    ''' The background colour is redrawn at once, because it is only the clear colour in Render. It
    ''' is still stored in both drawings.
    ''' </summary>
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        'bg color
        Dim oldc As Integer = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved2
        Dim c As Integer
        c = GetColor(oldc)
        If c <> 1 Then
            Drawings(CurrentDrawingIndex).DrawScreen.Reserved2 = c
            Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved2 = c
            Button13.BackColor = Color.FromArgb(c)
            If cancel3dupdate Then Exit Sub
            Render()
            cancelsetup = True
            SetUpdateButton()
            cancelsetup = False
            Button9.Focus()
        End If

    End Sub


    Private Sub TextFtIn1_ValueChanged(sender As Object, e As EventArgs) Handles TextFtIn1.ValueChanged
        'convert to currentdrawing
        'elevation parameter must be in inches
        Dim tx As Single
        If onerrflag Then On Error Resume Next

        If cancel3dupdate Then Exit Sub
        ' The elevation is converted from drawing units and stored as text in both drawings. It
        ' takes effect at the next build.
        tx = CType(TextFtIn1.Value, Single)
        ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex3D).DrawScreen.Units, tx, tx)
        Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationText = StrgNum(tx)
        ' save in 2d
        Drawings(CurrentDrawingIndex).DrawScreen.BaseElevationText = Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationText
        cancelsetup = True
        SetUpdateButton()

        cancelsetup = False

    End Sub

    Private Sub Form3d_Click(sender As Object, e As EventArgs) Handles Me.Click, Panel3.Click, Label10.Click, Panel2.Click
        ' A click on the form or its panels commits the elevation entry while that box still has
        ' focus.
        If TextFtIn1.Focused Then TextFtIn1_ValueChanged(0, Nothing)
    End Sub

    Private Sub LightsNud_MouseLeave(sender As Object, e As EventArgs) Handles LightsNud.MouseLeave
        Button4.Focus()
    End Sub

    ''' <summary>
    ''' Releases the three vertex buffers and sets them to Nothing, and callers then refill them
    ''' with OnCreateDevice. The argument becomes ResetTexture: False keeps the textures, True makes
    ''' Render recreate them.
    ''' </summary>
    Public Sub ResetData(resetTextures As Boolean)

        If Not (VertexBufferList Is Nothing) Then
            VertexBufferList.Dispose()
            VertexBufferList = Nothing
        End If
        If Not (LineVertexList Is Nothing) Then
            LineVertexList.Dispose()
            LineVertexList = Nothing
        End If
        If Not (TextureVertexList Is Nothing) Then
            TextureVertexList.Dispose()
            TextureVertexList = Nothing
        End If
        ResetTexture = resetTextures

    End Sub


    Private Sub DisposeTextures()
        ' Disposes each texture that is not Nothing and empties the list. TextureIndexList is left
        ' as it is.
        For Each tx As Texture In TexturesList
            If tx IsNot Nothing Then tx.Dispose()
        Next tx
        TexturesList.Clear()
    End Sub


    Private Sub Form3d_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Static SizeChangedFlag As Boolean = False
        ' Maximising and restoring do not raise ResizeEnd. So on maximise the buffers are rebuilt
        ' here, and on the first size change afterwards the textures are flagged.
        If Me.WindowState = FormWindowState.Maximized Then
            ResetData(True)
            OnCreateDevice(device, Nothing)
            Render()
            SizeChangedFlag = True
        ElseIf SizeChangedFlag Then
            ResetTexture = True
            Render()
            SizeChangedFlag = False
        End If

    End Sub
    Public Sub SlopeLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SlopeLst.SelectedIndexChanged
        If onerrflag Then On Error Resume Next
        Static Canceled As Boolean
        If Canceled Or cancel3dupdate Then Exit Sub
        Canceled = True
        ' Stores the slope as index + 1 in Reserved3 of both drawings. The static flag and
        ' cancel3dupdate block re-entry.
        Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3 = CType(SlopeLst.SelectedIndex + 1, String)
        ' save in 2d
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved3 = Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3
        cancelsetup = True
        SetUpdateButton()

        cancelsetup = False
        Canceled = False

    End Sub
    'v8
    Private Sub ListBox1_MouseEnter(sender As Object, e As EventArgs) Handles ListBox1.MouseEnter
        If onerrflag Then On Error Resume Next
        ' Focuses the layer list on hover only when this form is the foreground window, so it does
        ' not take focus from other applications.
        If Me.Handle = GetForegroundWindow() Then
            If Not ListBox1.Focused Then ListBox1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Leaving any of the three numeric boxes moves focus to Button3, so mouse-wheel input stops
    ''' reaching them.
    ''' </summary>
    Private Sub NumericUpDown1_MouseLeave(sender As Object, e As EventArgs) Handles NumericUpDown1.MouseLeave, LightsNud.MouseLeave, ScaleZNud.MouseLeave
        Button3.Focus()
    End Sub
End Class
