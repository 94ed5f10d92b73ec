' Stand-in for the ModbusTCP library's Master: a small Modbus TCP client with only the members that
' MeterControl calls. Its own codes: 253 not connected, 254 connection lost, 255 no reply in time.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Namespace ModbusTCP

    Public Class Master
        Implements IDisposable

        Public Delegate Sub ResponseData(ByVal id As UShort, ByVal func As Byte, ByVal values As Byte())
        Public Delegate Sub ExceptionData(ByVal id As UShort, ByVal func As Byte, ByVal exception As Byte)
        Public Event OnResponseData As ResponseData
        Public Event OnException As ExceptionData

        Private Const READ_HOLDING_REGISTER As Byte = 3
        Private Const NOT_CONNECTED As Byte = 253
        Private Const CONNECTION_LOST As Byte = 254
        Private Const TIMED_OUT As Byte = 255
        Private ReadOnly client As New TcpClient() With {.ReceiveTimeout = 3000, .SendTimeout = 3000}

        ''' <summary>
        ''' A failed connection does not throw: the Master stays unconnected and each read answers 253.
        ''' </summary>
        Public Sub New(ByVal ip As String, ByVal port As Integer)
            Try
                client.Connect(ip, port)
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ArgumentException
            End Try
        End Sub

        ''' <summary>
        ''' Sends the request and returns at once; the reply raises OnResponseData or OnException.
        ''' </summary>
        Public Sub ReadHoldingRegister(ByVal id As UShort, ByVal startAddress As UShort, ByVal numInputs As UShort)
            ThreadPool.QueueUserWorkItem(Sub(state)
                                             Dim values As Byte() = Nothing
                                             ReadHoldingRegister(id, startAddress, numInputs, values)
                                             If values IsNot Nothing Then RaiseEvent OnResponseData(id, READ_HOLDING_REGISTER, values)
                                         End Sub)
        End Sub

        ''' <summary>
        ''' Blocks until the reply is read; values stays Nothing when OnException was raised instead.
        ''' </summary>
        Public Sub ReadHoldingRegister(ByVal id As UShort, ByVal startAddress As UShort, ByVal numInputs As UShort, ByRef values As Byte())
            Dim request As Byte() = {CByte(id >> 8), CByte(id And &HFF), 0, 0, 0, 6, 0,
                                     READ_HOLDING_REGISTER, CByte(startAddress >> 8), CByte(startAddress And &HFF),
                                     CByte(numInputs >> 8), CByte(numInputs And &HFF)}
            Dim code As Byte
            SyncLock client
                code = Exchange(request, values)
            End SyncLock
            If code <> 0 Then
                values = Nothing
                RaiseEvent OnException(id, READ_HOLDING_REGISTER, code)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            client.Close()
        End Sub

        ' Returns 0 with the reply's data in values, or the exception code.
        Private Function Exchange(ByVal request As Byte(), ByRef values As Byte()) As Byte
            If Not client.Connected Then Return NOT_CONNECTED
            Try
                Dim stream As NetworkStream = client.GetStream()
                stream.Write(request, 0, request.Length)
                Dim header(6) As Byte
                If ReadAll(stream, header) Then
                    Dim pdu(header(4) * 256 + header(5) - 2) As Byte
                    If ReadAll(stream, pdu) Then
                        If (pdu(0) And &H80) <> 0 Then Return pdu(1)
                        values = New Byte(pdu(1) - 1) {}
                        Array.Copy(pdu, 2, values, 0, values.Length)
                        Return 0
                    End If
                End If
                client.Close()
                Return CONNECTION_LOST
            Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso
                                         CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.TimedOut
                client.Close()
                Return TIMED_OUT
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                client.Close()
                Return CONNECTION_LOST
            End Try
        End Function

        ' False when the other side has closed the connection. The meter stand-in reads with it too.
        Friend Shared Function ReadAll(ByVal stream As NetworkStream, ByVal buffer As Byte()) As Boolean
            Dim done As Integer = 0
            While done < buffer.Length
                Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
                If n = 0 Then Return False
                done += n
            End While
            Return True
        End Function

    End Class

End Namespace
