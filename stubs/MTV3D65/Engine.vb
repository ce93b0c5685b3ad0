' A plain stand-in for the MTV3D65 engine: it draws nothing. It keeps what the project hands in,
' computes what the project reads back, and writes the debug log.

Public Structure TV_3DVECTOR
    Public x As Single
    Public y As Single
    Public z As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.x = x : Me.y = y : Me.z = z
    End Sub
End Structure

Public Structure TV_COLOR
    Public r As Single
    Public g As Single
    Public b As Single
    Public a As Single
End Structure

Public Enum CONST_TV_ANGLE
    TV_ANGLE_DEGREE = 1
End Enum

Public Enum CONST_TV_WATERMARKPLACE
    TV_WATERMARK_UPRIGHT = 1
End Enum

Public Enum CONST_TV_MULTISAMPLE_TYPE
    TV_MULTISAMPLE_16_SAMPLES = 16
End Enum

' Key codes are the ones Windows Forms gives a key.
Public Enum CONST_TV_KEY
    TV_KEY_ESCAPE = Keys.Escape
End Enum

''' <summary>
''' What every instance of the engine's classes shares: the angle unit, the clock and the debug log.
''' </summary>
Friend Module EngineState

    ' Radians for one unit of the angles that the callers hand in.
    Friend AngleUnit As Double = 1

    Friend ReadOnly Clock As Stopwatch = Stopwatch.StartNew()

    Friend DebugOn As Boolean
    Friend DebugFile As String

    Friend Sub Log(ByVal sLine As String)
        If DebugOn AndAlso DebugFile <> "" Then File.AppendAllText(DebugFile, DateTime.Now.ToString("HH:mm:ss.fff ") & sLine & Environment.NewLine)
    End Sub

End Module

Public Class TVEngine

    Public Function TickCount() As Long
        Return Clock.ElapsedMilliseconds
    End Function

    Public Sub SetAngleSystem(ByVal eAngle As CONST_TV_ANGLE)
        AngleUnit = If(eAngle = CONST_TV_ANGLE.TV_ANGLE_DEGREE, Math.PI / 180, 1)
    End Sub

    Public Sub SetDebugMode(ByVal bDebug As Boolean, ByVal bDetailed As Boolean)
        DebugOn = bDebug
    End Sub

    Public Sub SetDebugFile(ByVal sFile As String)
        DebugFile = sFile
    End Sub

    Public Function Init3DWindowed(ByVal hWnd As Integer) As Boolean
        Log("Engine started windowed on window " & hWnd)
        Return True
    End Function

    Public Sub DisplayFPS(ByVal bShow As Boolean)
    End Sub

    Public Sub SetFPUPrecision(ByVal bPrecise As Boolean)
    End Sub

    Public Sub AllowMultithreading(ByVal bAllow As Boolean)
    End Sub

    Public Sub SetVSync(ByVal bVSync As Boolean)
    End Sub

    Public Sub SetSearchDirectory(ByVal sPath As String)
    End Sub

    Public Sub SetWatermarkParameters(ByVal ePlace As CONST_TV_WATERMARKPLACE, ByVal fAlpha As Single)
    End Sub

    Public Sub SetAntialiasing(ByVal bOn As Boolean, ByVal eSamples As CONST_TV_MULTISAMPLE_TYPE)
    End Sub

    Public Sub Clear()
    End Sub

    Public Sub RenderToScreen()
    End Sub

End Class

''' <summary>
''' Watches the keys that reach the program's windows.
''' </summary>
Public Class TVInputEngine
    Implements IMessageFilter

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101

    Private ReadOnly mHeld As New HashSet(Of Integer)
    ' Keys pressed since the last IsKeyPressed of them, so a quick tap is not missed.
    Private ReadOnly mPressed As New HashSet(Of Integer)

    Public Sub Initialize(ByVal bKeyboard As Boolean, ByVal bMouse As Boolean)
        If bKeyboard Then Application.AddMessageFilter(Me)
    End Sub

    Public Function IsKeyPressed(ByVal eKey As CONST_TV_KEY) As Boolean
        Return mPressed.Remove(eKey) Or mHeld.Contains(eKey)
    End Function

    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg = WM_KEYDOWN Then
            mHeld.Add(m.WParam.ToInt32) : mPressed.Add(m.WParam.ToInt32)
        ElseIf m.Msg = WM_KEYUP Then
            mHeld.Remove(m.WParam.ToInt32)
        End If
        Return False
    End Function

End Class
