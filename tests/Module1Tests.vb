''' <summary>
''' Runs Module1 against the simulated 34401 with Console output captured in a StringWriter, then
''' matches the printed text.
''' </summary>
Public Class Module1Tests
    <Fact>
    Public Sub MainRunsTheWholeJob()
        Dim out As New IO.StringWriter
        Console.SetOut(out)
        Console.SetIn(New IO.StringReader(vbLf))
        Example1.Module1.Main()
        Assert.Matches("^Identifier: \w+ .*\n.*\n  Driver Initialized\nInstrumentModel: 34401A .*\n\n  Measuring DC Voltage\nPoints: 5   Data: ([-\d.E]+, ){5}\n\nErrorQuery: 0, No error\n  Driver Closed\n\nDone", out.ToString())
    End Sub

    <Fact>
    Public Sub ReadInstrumentErrorPrintsTheQueueDownToZero()
        Dim dmm As New Agilent.Agilent34401.Interop.Agilent34401
        dmm.Initialize("GPIB0::2::INSTR", True, True, "Simulate=true")
        ' Zero is below the stub's range of 1 to 50000, so this queues error -222 and leaves the
        ' count at 1.
        dmm.Trigger.MultiPoint.Count = 0
        Dim out As New IO.StringWriter
        Console.SetOut(out)
        Example1.Module1.ReadInstrumentError(dmm)
        Assert.Equal(vbLf & "ErrorQuery: -222, Data out of range" & vbLf & "ErrorQuery: 0, No error" & vbLf, out.ToString())
    End Sub
End Class
