Imports System.Windows.Forms
Imports Xunit

' Runs inside the README's test command, whose stand-in sensor at /dev/ttyUSB0 measures CO2 612,
' temperature -550 and RH 4530 and garbles every second reply, and at /dev/ttyUSB1 nothing answers.
Public Class Form1Tests

    <Fact>
    Public Sub ListsTheSerialPortsOnLoad()
        ' Show raises the form's Load event, and the test expects the port list to be filled by
        ' then.
        Using Form As New AN105.Form1()
            Form.Show()
            Dim Ports As ComboBox = Form.Controls("ComboBox1")
            Assert.Contains("/dev/ttyUSB0", Ports.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub InitiatesAMeasurementAndShowsTheReadings()
        Using Form As New AN105.Form1()
            Form.Show()
            Dim Ports As ComboBox = Form.Controls("ComboBox1")
            Ports.SelectedItem = "/dev/ttyUSB0"
            CType(Form.Controls("Button2"), Button).PerformClick()
            CType(Form.Controls("Button1"), Button).PerformClick()
            Assert.Equal({"612", "-550", "4530"}, {Form.Controls("Label4").Text, Form.Controls("Label5").Text, Form.Controls("Label6").Text})
        End Using
    End Sub

    <Fact>
    Public Sub IgnoresTheButtonsUntilAPortIsPickedAndGivesUpOnASilentSensor()
        ' This Windows Forms timer ticks on the test's own thread, so it can still run and close a
        ' modal message box while PerformClick waits inside that box's message loop.
        Using Form As New AN105.Form1(), Closer As New Timer With {.Interval = 100}
            Form.Show()
            Dim Closed As Integer = 0
            AddHandler Closer.Tick, Sub()
                                        ' ToList copies the open forms first, so closing one does
                                        ' not change Application.OpenForms while it is being
                                        ' enumerated.
                                        For Each Message In Application.OpenForms.Cast(Of Form)().Where(Function(Shown) Shown IsNot Form).ToList()
                                            Message.Close()
                                            Closed += 1
                                        Next
                                    End Sub
            Closer.Start()
            CType(Form.Controls("Button2"), Button).PerformClick()
            CType(Form.Controls("Button1"), Button).PerformClick()
            ' With no port picked, neither click opened another form.
            Assert.Equal(0, Closed)
            CType(Form.Controls("ComboBox1"), ComboBox).SelectedItem = "/dev/ttyUSB1"
            ' Each click must close the port again, or the next one cannot set its name.
            CType(Form.Controls("Button2"), Button).PerformClick()
            CType(Form.Controls("Button1"), Button).PerformClick()
            ' Each click against the silent port is expected to show exactly one message.
            Assert.Equal(2, Closed)
        End Using
    End Sub
End Class
