Imports OmegaDP41ModbusTCPMeter
Imports Xunit

' Each test drives the control on a form against the meter stand-in, started on a free loopback port.
Public Class MeterControlTests
    Implements IDisposable

    ' 12345 with one decimal place, then 1234 negative with one decimal place.
    Private ReadOnly meter As New DP41Meter(0, "00203039", "00A004D2")

    Public Sub New()
        meter.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        meter.Stop()
    End Sub

    <Fact>
    Public Sub ConnectShowsConnAndReachesTheMeterOnItsPort()
        Using host As New MeterHost(meter.Port)
            host.Click("Connect To Meter")
            Assert.True(host.Meter.MeterConnected)
            Assert.Equal("CONN", host.Label("lblConnectionState").Text)
            Assert.Equal(Color.GreenYellow, host.Label("lblConnectionState").ForeColor)
            Assert.True(host.Reads("01234.5"))
        End Using
    End Sub

    <Fact>
    Public Sub GetReadingOffersToConnectAndShowsTheReading()
        Using host As New MeterHost(meter.Port)
            ' Nothing has connected yet, so Get Reading first asks whether to connect. The queued
            ' Yes answers that box. Single then proves that no other dialog appeared.
            host.Answers.Enqueue("Yes")
            Assert.True(host.Reads("01234.5"))
            Assert.Contains("Attempt connection now?", host.Dialogs.Single())
            Assert.Equal(1234.5F, host.Meter.MeterReading)
        End Using
    End Sub

    <Fact>
    Public Sub SetMeterIPAddressIsUsedByTheNextConnect()
        Using host As New MeterHost(meter.Port)
            ' With the address emptied, the first input box starts with "" and the second starts
            ' with the address entered in the first. This shows that the box opens with the
            ' current value.
            host.Meter.ModbusSlaveIPAddress = ""
            For Each time As Integer In {1, 2}
                host.Answers.Enqueue("127.0.0.1")
                host.Click("Set Meter IP Address")
            Next
            Assert.Equal({"", "127.0.0.1"}, host.Dialogs)
            Assert.Equal("127.0.0.1", host.Meter.ModbusSlaveIPAddress)
            host.Click("Connect To Meter")
            Assert.True(host.Reads("01234.5"))
        End Using
    End Sub

    <Fact>
    Public Sub PollingIntervalTakesWholeNumbersFrom1000To60000()
        Using host As New MeterHost(meter.Port)
            ' Each click takes one answer here. Trace: 5000 becomes 2000; 999 and 60001 are
            ' rejected and 2000 is kept; 1.5 is rejected as not an integer; 60000 is accepted.
            ' Each error box finds the queue empty and gets OK.
            For Each answer As String In {"2000", "999", "60001", "1.5", "60000"}
                host.Answers.Enqueue(answer)
                host.Click("Set Meter Polling Interval")
            Next
            ' This click proves that 60000 was kept, since its input box must start with 60000.
            host.Answers.Enqueue("60000")
            host.Click("Set Meter Polling Interval")
            Assert.Equal({"5000", "2000", "Polling interval must be between 1000 and 60000.  Invalid entry.",
                          "2000", "Polling interval must be between 1000 and 60000.  Invalid entry.",
                          "2000", "Polling interval must be an integer.  Invalid entry.", "2000", "60000"}, host.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub PollingShowsEachReadingUntilDisabled()
        Using host As New MeterHost(meter.Port)
            host.Meter.ConnectToModbusMeter()
            host.Answers.Enqueue("1000")
            host.Click("Set Meter Polling Interval")
            host.Click("Polling", "Enabled")
            Assert.True(host.Item("Polling", "Enabled").Checked)
            Assert.False(host.Item("Polling", "Disabled").Checked)
            Assert.True(host.WaitFor(Function() host.Digits.DigitText = "01234.5"))
            Assert.True(host.WaitFor(Function() host.Digits.DigitText = "0-123.4"))
            host.Click("Polling", "Disabled")
            Assert.False(host.Item("Polling", "Enabled").Checked)
            Assert.True(host.Item("Polling", "Disabled").Checked)
            ' 2.5 s is more than two 1000 ms intervals. If polling went on, the next reading,
            ' 01234.5, would change the digits within that time.
            Assert.False(host.WaitFor(Function() host.Digits.DigitText <> "0-123.4", 2.5))
        End Using
    End Sub

    <Fact>
    Public Sub PollingIsNotEnabledWithoutAConnection()
        Using host As New MeterHost(meter.Port)
            ' The No declines the offer to connect, which comes first. That is why Dialogs(1) is
            ' the notice that follows it.
            host.Answers.Enqueue("No")
            host.Click("Polling", "Enabled")
            Assert.Equal("Meter is not oonnected.  Polling will not be enabled", host.Dialogs(1))
            Assert.False(host.Item("Polling", "Enabled").Checked)
            Assert.True(host.Item("Polling", "Disabled").Checked)
            Assert.False(host.Meter.MeterConnected)
        End Using
    End Sub

    <Fact>
    Public Sub ReadWithNothingListeningSaysNotConnected()
        ' With nothing listening, the connect fails without an exception, and the later read
        ' reports not connected.
        meter.Stop()
        Using host As New MeterHost(meter.Port)
            host.Click("Connect To Meter")
            host.Click("Get Reading from Meter")
            ' With a condition that is always false, WaitFor just pumps messages for 1.5 s. That
            ' gives the read on the thread pool time to fail and its dialog time to be answered.
            host.WaitFor(Function() False, 1.5)
            Assert.Equal("Modbus says error: Not connected!", host.Dialogs.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ReadAfterTheMeterStopsSaysConnectionLostOnceAndKeepsTheReading()
        Using host As New MeterHost(meter.Port)
            host.Click("Connect To Meter")
            Assert.True(host.Reads("01234.5"))
            ' Stopping after a good read drops the connection, so the next read finds it closed.
            ' The flag and label go back to not connected, while the last digits and reading are
            ' kept.
            meter.Stop()
            host.Click("Get Reading from Meter")
            host.WaitFor(Function() False, 1.5)
            Assert.Equal("Modbus says error: Connection is lost!", host.Dialogs.Single())
            Assert.False(host.Meter.MeterConnected)
            Assert.Equal("NO CONN", host.Label("lblConnectionState").Text)
            Assert.Equal("01234.5", host.Digits.DigitText)
            Assert.Equal(1234.5F, host.Meter.MeterReading)
        End Using
    End Sub

    <Fact>
    Public Sub TemperatureUnitAndDisplayColorSetTheLabels()
        Using host As New MeterHost(meter.Port)
            ' NA gives a single space rather than an empty label.
            For Each unit In {(MeterControl.TemperatureUnits.Celsius, "°C"), (MeterControl.TemperatureUnits.Kelvin, "K"),
                              (MeterControl.TemperatureUnits.NA, " "), (MeterControl.TemperatureUnits.Fahrenheit, "°F")}
                host.Meter.TemperatureUnit = unit.Item1
                Assert.Equal(unit.Item2, host.Label("lblDegUnits").Text)
            Next
            host.Meter.DisplayColor = Color.Red
            Assert.Equal(Color.Red, host.Digits.DigitColor)
            Assert.Equal(Color.Red, host.Label("lblDegUnits").ForeColor)
        End Using
    End Sub

    ' The decoding of the meter's 4 bytes: byte 1's high nibble is the sign and decimal code, its low
    ' nibble bits 16 to 19, bytes 2 and 3 the low 16 bits. Consecutive rows show different digits.
    <Fact>
    Public Sub ReadingsAreDecodedByTheirSignAndDecimalCode()
        ' Worked rows: 00150000 has low nibble 5, so 5 × 65536 = 327680. 001FFFFF gives 15 × 65536
        ' + 65535 = 1048575, and the digits show only its last six, 048575. 00F03039 shows like
        ' code 1. The two-byte 0010 shows 999999 and leaves MeterReading at the 12345 from the row
        ' before.
        Dim rows = {("00103039", "012345", 12345.0F), ("00203039", "01234.5", 1234.5F), ("00303039", "0123.45", 123.45F),
                    ("00403039", "012.345", 12.345F), ("00503039", "01.2345", 1.2345F), ("00603039", "0.12345", 0.12345F),
                    ("00903039", "-12345", -12345.0F), ("00A03039", "-1234.5", -1234.5F), ("00B03039", "-123.45", -123.45F),
                    ("00C03039", "-12.345", -12.345F), ("00D03039", "-1.2345", -1.2345F), ("00E03039", "-.12345", -0.12345F),
                    ("00150000", "327680", 327680.0F), ("00F03039", "012345", 12345.0F), ("0010", "999999", 12345.0F),
                    ("001FFFFF", "048575", 1048575.0F)}
        Dim decoder As New DP41Meter(0, rows.Select(Function(r) r.Item1).ToArray())
        decoder.Start()
        Try
            Using host As New MeterHost(decoder.Port)
                host.Click("Connect To Meter")
                For Each row In rows
                    ' Reads would pass at once if the digits already showed the expected text. The
                    ' message names the row and what appeared instead.
                    Assert.True(host.Reads(row.Item2), row.Item1 & " showed " & host.Digits.DigitText)
                    ' The tolerance allows for float rounding of the decimal results, such as
                    ' 0.12345.
                    Assert.Equal(row.Item3, host.Meter.MeterReading, 0.0001F)
                Next
            End Using
        Finally
            decoder.Stop()
        End Try
    End Sub

End Class
