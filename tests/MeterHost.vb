' Holds a MeterControl on a shown form, as a host program does: clicks its menu and answers its
' dialogs (MsgBox and InputBox) from a timer while they are open.
Imports System.Reflection
Imports System.Threading
Imports OmegaDP41ModbusTCPMeter
Imports Owf.Controls

Friend Class MeterHost
    Implements IDisposable

    Public ReadOnly Meter As New MeterControl With {.Dock = DockStyle.Fill}
    ' The text of each message box, or the text that each input box started with.
    Public ReadOnly Dialogs As New List(Of String)
    ' Yes, No or OK for a message box, the text to enter for an input box; OK when none is left.
    Public ReadOnly Answers As New Queue(Of String)
    Private ReadOnly form As New Form
    Private ReadOnly answered As New HashSet(Of Form)
    Private WithEvents DialogTimer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal port As Integer)
        Meter.ModbusSlaveIPAddress = "127.0.0.1"
        Meter.ModbusSlavePort = port
        form.Controls.Add(Meter)
        form.Show()
        DialogTimer.Start()
    End Sub

    Public ReadOnly Property Digits As DigitalDisplayControl
        Get
            Return CType(Meter.Controls.Find("DigitalDisplayControl1", True)(0), DigitalDisplayControl)
        End Get
    End Property

    Public Function Label(ByVal name As String) As Label
        Return CType(Meter.Controls.Find(name, True)(0), Label)
    End Function

    ' A menu item of the control's context menu, by its path, e.g. "Polling", "Enabled".
    Public Function Item(ByVal ParamArray path As String()) As ToolStripMenuItem
        Dim items As ToolStripItemCollection = Digits.ContextMenuStrip.Items
        Dim found As ToolStripMenuItem = Nothing
        For Each text As String In path
            found = items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = text)
            items = found.DropDownItems
        Next
        Return found
    End Function

    Public Sub Click(ByVal ParamArray path As String())
        Item(path).PerformClick()
    End Sub

    ' Clicks "Get Reading from Meter" and waits for the digits to show the text.
    Public Function Reads(ByVal text As String) As Boolean
        Click("Get Reading from Meter")
        Return WaitFor(Function() Digits.DigitText = text)
    End Function

    ' Pumps messages until the condition holds or the time is up; returns the condition.
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 5) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    Private Sub DialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DialogTimer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form AndAlso Not answered.Contains(f)).ToList()
            answered.Add(dialog)
            Dim answer As String = If(Answers.Count > 0, Answers.Dequeue(), "OK")
            Dim box As TextBox = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()
            If box Is Nothing Then
                Dialogs.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                dialog.DialogResult = CType([Enum].Parse(GetType(DialogResult), answer), DialogResult)
            Else
                Dialogs.Add(box.Text)
                box.Text = answer
                dialog.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DialogTimer.Dispose()
        form.Dispose()
    End Sub

End Class
