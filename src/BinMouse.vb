''' <summary>
''' Wraps a private reader that opens a named device for exclusive use, reads six-byte records from
''' it in a loop, and raises X and Y deltas from each full record. The outer class forwards only
''' non-zero deltas to its own subscribers and passes itself as the sender. Connect creates the
''' reader once, wires its event and then calls through to it. The reader's loop runs on the calling
''' thread, so Connect does not return until the loop stops, and Disconnect has to come from another
''' thread or from inside a MouseMoveDelta handler. Each finalizer disconnects a reader that is
''' still connected.
''' </summary>
Public Class BinMouse
    Private m_driver As MsMouse = Nothing
    Public Event MouseMoveDelta(ByVal sender As BinMouse, ByVal DeltaX As Integer, ByVal DeltaY As Integer)

    Public Sub New()

    End Sub

    Protected Overrides Sub Finalize()
        If m_driver IsNot Nothing Then
            If m_driver.IsConnected = True Then
                m_driver.Disconnect()
            End If
        End If
        MyBase.Finalize()
    End Sub

    Public Sub Connect()
        ' The reader is created and its handler attached only once, so later Connect calls reuse
        ' it; calling Connect while the reader is still connected makes the reader throw.
        If m_driver Is Nothing Then
            m_driver = New MsMouse
            AddHandler m_driver.MouseMoveDelta, AddressOf MouseMoveDeltaHandler
        End If
        m_driver.Connect()
    End Sub

    Public Sub Disconnect()
        ' Does nothing before the first Connect. After that, calling it on a reader that is not
        ' connected throws from the reader.
        If m_driver IsNot Nothing Then m_driver.Disconnect()
    End Sub

    Private Sub MouseMoveDeltaHandler(ByVal DeltaX As Int32, ByVal DeltaY As Int32)
        ' Records whose deltas are both zero are dropped here, so subscribers never see a (0, 0)
        ' move.
        If DeltaX <> 0 OrElse DeltaY <> 0 Then RaiseEvent MouseMoveDelta(Me, DeltaX, DeltaY)
    End Sub

    Private Class MsMouse
        Private Phandle As Integer
        Private Const MAX_FILESPEC As Int32 = 512
        Private Const GENERIC_READ As Int32 = -2147483648 'h80000000
        Private Const GENERIC_WRITE As Int32 = &H40000000
        Private Const FILE_FLAG_OVERLAPPED = &H40000000

        Private Declare Function ReadFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer As IntPtr, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Integer
        Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Int32, ByVal dwShareMode As Int32, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, ByVal hTemplateFile As Int32) As Integer
        Private Declare Function CloseHandle Lib "kernel32" (ByVal hFile As Integer) As Integer

        Public Event MouseMoveDelta(ByVal DeltaX As Int32, ByVal DeltaY As Int32)

        Private Device As _deviceNotifyProp
        Private Structure _deviceNotifyProp
            Public DeviceHandle As IntPtr
            Public NotifyHandle As IntPtr
            Public DeviceName As String
            Public Description As String
            Public IsConnected As Boolean
            Public IsUp As Boolean
        End Structure

        Public Sub New()

        End Sub

        Protected Overrides Sub Finalize()
            If Device.IsConnected = True Then Disconnect()
            MyBase.Finalize()
        End Sub

        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return Device.IsConnected
            End Get
        End Property

        Public Sub Connect()
            If Device.IsConnected = True Then Throw New Exception("MsMouse cannot reconnect.")

            ' Share mode 0 asks for exclusive access, and disposition 3 is OPEN_EXISTING, so the
            ' device must already exist. No flags: the run loop reads synchronously, without an
            ' overlapped structure.
            Phandle = CreateFile("MVN_DEV", GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, 3, 0, 0)
            ' A zero or negative handle counts as failure, which includes the -1 that CreateFile
            ' returns when it cannot open the device.
            If Phandle <= 0 Then
                Throw New Exception("Unable to reserve interrupts.")
            Else
                Device.DeviceHandle = New IntPtr(Phandle)
                Device.IsConnected = True
                ' Runloop blocks here, so Connect returns only after StopRunloop clears IsUp and
                ' the current read comes back.
                Runloop()
            End If
        End Sub

        Public Sub Disconnect()
            ' The flags are cleared before CloseHandle, so even a failed close leaves the object
            ' marked disconnected, and the run loop ends after its current read.
            If Device.IsConnected = True Then
                Me.Device.IsConnected = False
                StopRunloop()
            Else
                Throw New Exception("MsMouse cannot disconnect unconnected device.")
            End If
            If CloseHandle(Phandle) = 0 Then
                Throw New Exception("Unable to release I/O reservation.")
            End If
            Device.DeviceHandle = IntPtr.Zero
        End Sub

        Private Sub Runloop()
            If Phandle = 0 Then
                Me.Device.IsConnected = False
            Else
                Device.IsUp = True
                ' One six-byte unmanaged buffer is allocated and reused for every read, and it is
                ' freed only after the loop exits.
                Dim ptCSR As System.IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(&H6)
                Dim dwBytesRead As Integer

                Do While Device.IsUp = True
                    ReadFile(Phandle, ptCSR, &H6, dwBytesRead, IntPtr.Zero)
                    ' Only dwBytesRead decides what happens; any count other than six, such as
                    ' zero or five, is skipped and the loop reads again.
                    Select Case dwBytesRead
                        Case 0
                            ' Empty
                        Case &H5
                            ' Invalid message length
                        Case &H6
                            ' Bytes 0 and 1 of a record are not used. Bytes 2-3 hold Y and bytes
                            ' 4-5 hold X, each as a signed 16-bit value, so a pair FF FF reads as
                            ' -1.
                            Dim ImpulseDeltaY As Int16 = Runtime.InteropServices.Marshal.ReadInt16(ptCSR, 2)
                            Dim ImpulseDeltaX As Int16 = Runtime.InteropServices.Marshal.ReadInt16(ptCSR, 4)
                            RaiseEvent MouseMoveDelta(ImpulseDeltaX, ImpulseDeltaY)
                    End Select
                Loop
                Runtime.InteropServices.Marshal.FreeHGlobal(ptCSR)
            End If
        End Sub

        Private Sub StopRunloop()
            ' Only the flag changes here; the loop sees it at its next check, after any read in
            ' progress returns.
            Device.IsUp = False
        End Sub

    End Class

End Class
