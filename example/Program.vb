' The short example: a form that holds one MeterControl, set from the command line.
'   Example.exe address port [TemperatureUnit] [DisplayColor]      e.g. Example.exe 127.0.0.1 1502 Celsius Gold
Imports OmegaDP41ModbusTCPMeter

Module Program

    Sub Main(ByVal args As String())
        Dim meter As New MeterControl With {.Dock = DockStyle.Fill, .ModbusSlaveIPAddress = args(0), .ModbusSlavePort = CInt(args(1))}
        If args.Length > 2 Then meter.TemperatureUnit = [Enum].Parse(GetType(MeterControl.TemperatureUnits), args(2))
        If args.Length > 3 Then meter.DisplayColor = Color.FromName(args(3))
        Dim form As New Form With {.Text = "Omega DP41 meter", .ClientSize = meter.Size}
        form.Controls.Add(meter)
        Application.Run(form)
    End Sub

End Module
