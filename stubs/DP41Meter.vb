' Stand-in for the Omega DP41 panel meter: a Modbus TCP slave on 127.0.0.1 that answers a function 3
' read of holding register 11 with its readings in turn, each given as a hex string.
'   Stubs.exe port reading [reading ...]      e.g. Stubs.exe 1502 00203039 00A004D2
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports ModbusTCP

Public Class DP41Meter

    Private ReadOnly listener As TcpListener
    Private ReadOnly readings As String()
    Private nextReading As Integer
    Private connection As TcpClient

    Public Sub New(ByVal port As Integer, ByVal ParamArray readings As String())
        listener = New TcpListener(IPAddress.Loopback, port)
        Me.readings = readings
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Dim meter As New DP41Meter(CInt(args(0)), args.Skip(1).ToArray())
        meter.Start()
        Console.WriteLine("Omega DP41 stand-in on 127.0.0.1:{0}", meter.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start()
        listener.Start()
        Dim server As New Thread(AddressOf Serve) With {.IsBackground = True}
        server.Start()
    End Sub

    ' Stops listening and drops the connection, as a meter that goes away.
    Public Sub [Stop]()
        listener.Stop()
        If connection IsNot Nothing Then connection.Close()
    End Sub

    ' One connection after another, until stopped.
    Private Sub Serve()
        Try
            Do
                connection = listener.AcceptTcpClient()
                Try
                    Answer(connection.GetStream())
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
                End Try
                connection.Close()
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            'The listener was stopped
        End Try
    End Sub

    Private Sub Answer(ByVal stream As NetworkStream)
        Dim header(6) As Byte
        While Master.ReadAll(stream, header)
            Dim pdu(header(4) * 256 + header(5) - 2) As Byte
            If Not Master.ReadAll(stream, pdu) Then Exit While
            Dim reply As Byte()
            If pdu(0) <> 3 Then
                reply = {CByte(pdu(0) Or &H80), 1}
            ElseIf pdu(1) * 256 + pdu(2) <> 11 Then
                reply = {&H83, 2}
            Else
                Dim reading As String = readings(nextReading)
                nextReading = (nextReading + 1) Mod readings.Length
                Dim data As Byte() = Enumerable.Range(0, reading.Length \ 2).Select(Function(i) Convert.ToByte(reading.Substring(i * 2, 2), 16)).ToArray()
                reply = New Byte() {3, CByte(data.Length)}.Concat(data).ToArray()
            End If
            Dim frame As Byte() = header.Take(4).Concat({CByte((reply.Length + 1) >> 8), CByte((reply.Length + 1) And &HFF), header(6)}).Concat(reply).ToArray()
            stream.Write(frame, 0, frame.Length)
        End While
    End Sub

End Class
