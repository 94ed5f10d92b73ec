Imports System.ComponentModel
Imports System.Threading
Imports ModbusTCP

''' <summary>
''' This control shows one meter register on a seven-segment display. Polling is off at start and
''' the timer defaults to 5000 ms.
''' </summary>
Public Class MeterControl

    Public Enum TemperatureUnits
        Fahrenheit
        Celsius
        Kelvin
        NA
    End Enum

    Private MBMaster As Master
    Private mTemperatureUnit As TemperatureUnits = TemperatureUnits.Fahrenheit
    Private mModbusSlaveIPAddress As String = String.Empty
    Private mDisplayColor As Color
    Private mModbusConnected As Boolean = False
    Private mDisplayColorGreen As Color = Color.GreenYellow
    Private mDisplayColorRed As Color = Color.Red
    Private mDisplayColorAmber As Color = Color.Gold
    Private miMinPollingInterval As Integer = 1000
    Private miMaxPollingInterval As Integer = 60000
    Private msngMeterReading As Single = 0
    Private mbMeterConnected As Boolean = False
    Private miModbusSlavePort As Integer = 502
    Private Const MODBUS_FUNCTION_CODE As UShort = 3
    Private Const MODBUS_REGISTERS_TO_READ As Byte = 1

    Public Shadows Property ModbusSlaveIPAddress() As String
        Get
            Return mModbusSlaveIPAddress
        End Get
        Set(ByVal value As String)
            mModbusSlaveIPAddress = value
        End Set
    End Property

    Public Shadows Property ModbusSlavePort() As Integer
        Get
            Return miModbusSlavePort
        End Get
        Set(ByVal value As Integer)
            miModbusSlavePort = value
        End Set
    End Property

    ''' <summary>
    ''' Until this is set, the getter returns an empty Color, while the digits keep the colour set
    ''' in the designer.
    ''' </summary>
    Public Shadows Property DisplayColor() As Color
        Get
            Return mDisplayColor
        End Get
        Set(ByVal value As Color)
            mDisplayColor = value
            DigitalDisplayControl1.DigitColor = mDisplayColor
            lblDegUnits.ForeColor = mDisplayColor
        End Set
    End Property

    ''' <summary>
    ''' NA shows a single space instead of a unit.
    ''' </summary>
    Public Shadows Property TemperatureUnit() As TemperatureUnits
        Get
            Return mTemperatureUnit
        End Get
        Set(ByVal value As TemperatureUnits)
            mTemperatureUnit = value
            Select Case mTemperatureUnit
                Case TemperatureUnits.Fahrenheit
                    lblDegUnits.Text = "°F"
                Case TemperatureUnits.Celsius
                    lblDegUnits.Text = "°C"
                Case TemperatureUnits.Kelvin
                    lblDegUnits.Text = "K"
                Case TemperatureUnits.NA
                    lblDegUnits.Text = " "
            End Select
        End Set
    End Property

    Public ReadOnly Property MeterReading As Single
        Get
            Return msngMeterReading
        End Get
    End Property

    Public Shadows Property MeterConnected() As Boolean
        Get
            Return mbMeterConnected
        End Get
        Private Set(ByVal value As Boolean)
            mbMeterConnected = value

            If mbMeterConnected Then
                lblConnectionState.Text = "CONN"
                lblConnectionState.ForeColor = mDisplayColorGreen
            Else
                lblConnectionState.Text = "NO CONN"
                lblConnectionState.ForeColor = mDisplayColorRed
            End If
        End Set
    End Property

    ''' <summary>
    ''' Handlers are attached to each new Master that this creates, and taken off the one it replaces.
    ''' MeterConnected is set true here once a Master is created, and false when the Master reports
    ''' that it is not connected, has lost the connection or timed out.
    ''' </summary>
    Public Sub ConnectToModbusMeter()
        If MBMaster IsNot Nothing Then
            RemoveHandler MBMaster.OnResponseData, AddressOf MBmaster_OnResponseData
            RemoveHandler MBMaster.OnException, AddressOf MBmaster_OnException
            MBMaster.Dispose()
        End If
        Try
            MBMaster = New Master(ModbusSlaveIPAddress, ModbusSlavePort)
            AddHandler MBMaster.OnResponseData, AddressOf MBmaster_OnResponseData
            AddHandler MBMaster.OnException, AddressOf MBmaster_OnException
        Catch ex As Exception
            MBMaster = Nothing
        End Try
        If MBMaster IsNot Nothing Then
            'No errors connecting, let's set the MeterConnected flag true
            MeterConnected = True
        Else
            'Couldn't connect, set the MeterConnected flag false and show an error
            MeterConnected = False
            MsgBox(String.Format("Connection failed - Modbus Slave IP Address {0}, Modbus Slave Port {1}.  Ping to make sure IP Address is correct.", mModbusSlaveIPAddress, miModbusSlavePort), MsgBoxStyle.Critical)
        End If
    End Sub

    'ModbusFunctiond == 3 Is Ready fucntion code
    'ModbusFunctiond == 255 Is exception function code
    Private Sub MBmaster_OnResponseData(ByVal ModbusFunctionCode As UInt16, ByVal ModbusFunction As Byte, ByVal byteValues() As Byte)
        'The meter polling timer, master, and this function all run on different threads.  This function can't directly 
        'read or write values from or to UI control within the form, nor other controls.  We have to go back into the main form thread
        'in order to modify these values.  

        If Me.InvokeRequired Then
            ' This re-posts the same arguments to the UI thread and returns. The body then runs
            ' only once, on the thread that owns the display.
            Me.BeginInvoke(New Master.ResponseData(AddressOf MBmaster_OnResponseData), ModbusFunctionCode, ModbusFunction, byteValues)
            Exit Sub
        End If

        Select Case ModbusFunctionCode
            Case MODBUS_FUNCTION_CODE 'Function code 3 returns holding registers.  Write the value to the display
                DigitalDisplayControl1.DigitText = GetOmegaValueFromByteArray(byteValues)

            ' Code 255 is accepted without any change to the display, so the last good reading
            ' stays on screen.
            Case 255 'Command 255 is exception/error message

        End Select
    End Sub

    'In this sub, show exception messages
    Private Sub MBmaster_OnException(ByVal ModbusFunctionCode As UInt16, ByVal ModbusFunction As Byte, ByVal ModbusException As Byte)
        Dim Message As String

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Master.ExceptionData(AddressOf MBmaster_OnException), ModbusFunctionCode, ModbusFunction, ModbusException)
            Exit Sub
        End If

        Message = "Modbus says error: "
        ' Codes 1-6 and 10 are standard Modbus exception codes. Codes 253-255 are not Modbus
        ' exception codes.
        Select Case ModbusException
            Case 1
                Message = Message + "Illegal function!"
            Case 2
                Message = Message + "Illegal data adress!"
            Case 3
                Message = Message + "Illegal data value!"
            Case 4
                Message = Message + "Slave device failure!"
            Case 5
                Message = Message + "Acknoledge!"
            Case 6
                Message = Message + "Slave is busy!"
            Case 10
                Message = Message + "Gateway path unavailbale!"
            Case 255
                Message = Message + "Slave timed out!"
            Case 254
                Message = Message + "Connection is lost!"
            Case 253
                Message = Message + "Not connected!"
        End Select
        If ModbusException >= 253 Then MeterConnected = False
        MsgBox(Message, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' This blocks until the reply is read, then decodes it on the calling thread. If called from a
    ''' worker thread, the display write would need marshalling.
    ''' </summary>
    Private Sub SyncReadHoldReg(ByVal StartAddress As UInt16)
        Dim values As Byte() = Nothing

        'Read 1 holding register - this is the analog value
        MBMaster.ReadHoldingRegister(MODBUS_FUNCTION_CODE, StartAddress, MODBUS_REGISTERS_TO_READ, values)
        DigitalDisplayControl1.DigitText = GetOmegaValueFromByteArray(values)
    End Sub

    'Read one holding register - the @ function code = 3
    Private Sub AsyncReadHoldReg(ByVal StartAddress As UInt16)
        'Read 1 holding register - this is the analog value
        MBMaster.ReadHoldingRegister(MODBUS_FUNCTION_CODE, StartAddress, MODBUS_REGISTERS_TO_READ)
    End Sub

    '11, meter current value; 266, Min reading; 780, Maximum reading.

    Private Sub GetReadingFromMeterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GetReadingFromMeterToolStripMenuItem.Click
        If Not MeterConnected Then
            If MsgBox(String.Format("Meter is not oonnected.  Modbus Slave IP Address {0}, Modbus Slave Port {1}.  Attempt connection now?", mModbusSlaveIPAddress, miModbusSlavePort), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                ConnectToModbusMeter()
            End If
        End If

        If MBMaster IsNot Nothing AndAlso MeterConnected Then
            'Async register reads can throw firwalls because the firewall can't associate the response with a locally requested socket action.  
            AsyncReadHoldReg(11)
        End If
    End Sub

    Private Sub ConnectToMeterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConnectToMeterToolStripMenuItem.Click
        ConnectToModbusMeter()
    End Sub

    Private Sub SetMeterIPAddressToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetMeterIPAddressToolStripMenuItem.Click
        'Prompt the user to set the Modbus Slave's IP Address
        ModbusSlaveIPAddress = InputBox("Please enter IP Address of the Modbus Device to connect to:", "Enter IP Address", ModbusSlaveIPAddress)
    End Sub

    Private Function GetOmegaValueFromByteArray(ByVal byteArray() As Byte) As String
        'According to testing, byte 1 of the array is a decimal count
        'byte 2 is high-order byte for the low word of a 4 byte "double" word
        'byte 3 is low-order byte for the low word of a 4 byte "double" word
        'byte 4 A4-A3= High word of 4 byte "double" word.
        'The Omega doc references bits  starting from the left, which one can only assume is the high 
        'order byte.  But the descriptions given are for 0-7, like a low order byte mapping.
        'Once you know the concept works, it doesn't really matter what the Omega doc says if
        'you do your own testing on the processing of the byte array.
        Dim scalingFactor As Single = 1
        Dim decimalDisplay As String = String.Empty

        'Check to make sure the value returned has a length of 4 bytes.  If not, just return the error
        'condition value of 999999
        If byteArray.Length <> 4 Then
            Return "999999"
        End If

        ' Byte 0 is never read. Byte 1 carries two fields: its low nibble is bits 16-19 of the
        ' reading, and its high nibble is the sign and decimal code.
        Dim D4nibble As Byte = byteArray(1)
        ' The bytes are reversed because Modbus sends the high byte first, while BitConverter on a
        ' little-endian machine treats the first byte as the low one.
        Dim lowOrderByte() As Byte = {byteArray(3), byteArray(2)}
        ' This is a UInt32 so that bits 16-19 can be added on top of the 16-bit word, giving a
        ' maximum of 1048575.
        Dim bitmask As UInt32 = BitConverter.ToUInt16(lowOrderByte, 0)

        'Assign boolean values from the D4 bits of the second byte of the array to the bit mask
        'A1
        If D4nibble And 1 Then
            bitmask += 65536
        End If
        'A2
        If D4nibble And 2 Then
            bitmask += 131072
        End If
        'A3
        If D4nibble And 4 Then
            bitmask += 262144
        End If
        'B1
        If D4nibble And 8 Then
            bitmask += 524288
        End If

        Dim D3nibble(3) As String
        D3nibble(0) = "0"
        D3nibble(1) = "0"
        D3nibble(2) = "0"
        D3nibble(3) = "0"

        If D4nibble And 16 Then
            D3nibble(3) = "1"
        End If

        If D4nibble And 32 Then
            D3nibble(2) = "1"
        End If

        If D4nibble And 64 Then
            D3nibble(1) = "1"
        End If

        If D4nibble And 128 Then
            D3nibble(0) = "1"
        End If

        ' The string reads from bit 128 down to bit 16. The first character is the sign and the
        ' other three give the decimal count plus one. For example, &H20 gives "0010", which is
        ' one decimal place.
        Dim D3nibbleString As String = String.Concat(D3nibble(0), D3nibble(1), D3nibble(2), D3nibble(3))
        ' Any pattern not listed here, such as "0000", "0111", "1000" or "1111", keeps
        ' scalingFactor at 1 and decimalDisplay empty, so ToString uses general formatting.
        Select Case D3nibbleString
            Case "0001"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 1
                decimalDisplay = "0"
            Case "0010"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 0.1
                decimalDisplay = ".0"
            Case "0011"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 0.01
                decimalDisplay = ".00"
            Case "0100"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 0.001
                decimalDisplay = ".000"
            Case "0101"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 0.0001
                decimalDisplay = ".0000"
            Case "0110"
                'B2-B4 0 0 0.0 0.00 0.000 0.0000 0.00000
                scalingFactor = 0.00001
                decimalDisplay = ".00000"

            Case "1001"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -1
                decimalDisplay = "0"
            Case "1010"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -0.1
                decimalDisplay = ".0"
            Case "1011"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -0.01
                decimalDisplay = ".00"
            Case "1100"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -0.001
                decimalDisplay = ".000"
            Case "1101"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -0.0001
                decimalDisplay = ".0000"
            Case "1110"
                'B2-B4 0.00001 -0.0001 -0.001 -0.01 -0.1 0.0000 -0.00000
                scalingFactor = -0.00001
                decimalDisplay = ".00000"
        End Select

        ' This runs only after a 4-byte reply. When the length check fails, MeterReading keeps the
        ' previous value.
        msngMeterReading = bitmask * scalingFactor

        'Meter readings will have between 3 and 7 digits, depending on the scaling factor.  Format the value accordingly
        Dim returnValue As String = "000000000" & msngMeterReading.ToString(decimalDisplay)
        ' Seven characters allow for the point. Any digits past six are dropped from the left, so
        ' 1048575 with no decimals shows as "048575".
        If returnValue.Contains(".") Then
            returnValue = returnValue.Substring(returnValue.Length - 7)
        Else
            returnValue = returnValue.Substring(returnValue.Length - 6)
        End If
        Return returnValue
    End Function

    Private Sub menuPollingEnabled_Click(sender As Object, e As EventArgs) Handles menuPollingEnabled.Click
        If Not MeterConnected Then
            If MsgBox(String.Format("Meter is not oonnected.  Modbus Slave IP Address {0}, Modbus Slave Port {1}.  Attempt connection now?", mModbusSlaveIPAddress, miModbusSlavePort), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                ConnectToModbusMeter()
            End If
        End If

        ' The timer is enabled only when connected. Both Checked and CheckState are set so that
        ' exactly one of Enabled and Disabled shows as checked.
        If MeterConnected Then
            'Change the menus to show the state change
            menuPollingDisabled.Checked = False
            menuPollingEnabled.Checked = True
            menuPollingDisabled.CheckState = CheckState.Unchecked
            menuPollingEnabled.CheckState = CheckState.Checked
            'Enable meter polling
            TimerPolling.Enabled = True
        Else
            MsgBox(String.Format("Meter is not oonnected.  Polling will not be enabled", mModbusSlaveIPAddress, miModbusSlavePort), MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Disabling needs no connection check. Stopping the timer halts further reads, but a reply
    ''' that is already in flight still updates the display.
    ''' </summary>
    Private Sub menuPollingDisabled_Click(sender As Object, e As EventArgs) Handles menuPollingDisabled.Click
        'Change the menus to show the state change
        menuPollingEnabled.Checked = False
        menuPollingDisabled.Checked = True
        menuPollingEnabled.CheckState = CheckState.Unchecked
        menuPollingDisabled.CheckState = CheckState.Checked
        'Disable meter polling
        TimerPolling.Enabled = False
    End Sub

    ''' <summary>
    ''' The Windows Forms timer ticks on the UI thread. No request is sent until a Master exists and
    ''' MeterConnected is true.
    ''' </summary>
    Private Sub TimerPolling_Tick(sender As Object, e As EventArgs) Handles TimerPolling.Tick
        If MBMaster IsNot Nothing Then
            'Async register reads can throw firwalls because the firewall can't associate the response with a locally requested socket action.  
            If MeterConnected Then
                AsyncReadHoldReg(11)
            End If
        End If

    End Sub

    Private Sub SetMeterPollingIntervalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetMeterPollingIntervalToolStripMenuItem.Click
        'Prompt the user for the polling interval.  
        Dim inputValue As Integer = 0
        If Integer.TryParse(InputBox("Please enter the polling interval in milliseconds: ", "Set Modbus Polling Interval", TimerPolling.Interval.ToString()), inputValue) Then
            ' The bounds are inclusive (1000 to 60000 ms). Out-of-range or non-integer input
            ' leaves the current interval unchanged.
            If inputValue >= miMinPollingInterval And inputValue <= miMaxPollingInterval Then
                'Set the poll time.  Validate between the minimum and maximum polling intervals.
                TimerPolling.Interval = inputValue
            Else
                MsgBox(String.Format("Polling interval must be between {0} and {1}.  Invalid entry.", miMinPollingInterval.ToString(), miMaxPollingInterval.ToString()), MsgBoxStyle.Exclamation, "Invalid Entry")
            End If
        Else
            MsgBox("Polling interval must be an integer.  Invalid entry.", MsgBoxStyle.Exclamation, "Invalid Entry")
        End If
    End Sub

End Class
