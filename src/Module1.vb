' Runs a digital multimeter session through its instrument driver: prints the driver identity,
' initializes the session in simulation mode, configures a DC voltage measurement, takes five
' samples and prints them, then drains the instrument error queue. An exception thrown by any of
' these steps is caught and printed. The session is closed afterwards only if initialization
' succeeded.
Imports Agilent.Agilent34401.Interop

Module Module1

    Sub Main()
        Dim dmm As Agilent34401
        Dim i As Integer
        Dim doubleArray As Double()

        dmm = New Agilent34401

        Try

            ' Show the dmm identity
            Console.Write("Identifier: " & dmm.Identity.Identifier)
            Console.WriteLine("   Revision: " & dmm.Identity.Revision)
            Console.WriteLine("Description: " & dmm.Identity.Description)

            ' Initialize the dmm
            'to simulate use the following line
            dmm.Initialize("GPIB0::2::INSTR", True, True, "QueryInstrStatus=true, Simulate=true")

            Console.WriteLine("  Driver Initialized")

            Console.Write("InstrumentModel: " & dmm.Identity.InstrumentModel)
            Console.WriteLine("   FirmwareRevision: " & dmm.Identity.InstrumentFirmwareRevision)


            ' Make a measurement
            Console.WriteLine()
            Console.WriteLine("  Measuring DC Voltage")

            ' Configure the dmm for voltage measurements
            dmm.DCVoltage.Configure(-1.0, 1.0)

            ' Set the sample count
            dmm.Trigger.MultiPoint.Count = 5

            '  Take a multiple point reading
            Call dmm.Measurement.ReadMultiPoint(5000, doubleArray)

            '  Printout the data
            Console.Write("Points: {0}   Data: ", doubleArray.Length)
            ' Each value is printed followed by a comma, so the line ends with a trailing comma.
            For i = 0 To doubleArray.Length - 1
                Console.Write("{0}, ", doubleArray(i))
            Next
            Console.WriteLine()


            ' Check instrument errors by calling ErrorQuery
            Call ReadInstrumentError(dmm)


        Catch exception As Exception

            Console.WriteLine()
            Console.WriteLine("Exception Error:")
            Console.WriteLine("  " & exception.Message)

        End Try

        ' Checking Initialized keeps Close from being called when Initialize itself threw before a
        ' session was opened.
        If dmm.Initialized Then
            dmm.Close()
            Console.WriteLine("  Driver Closed")
        End If

        Console.WriteLine()
        Console.Write("Done - Press Enter to Exit ")
        Console.ReadLine()

    End Sub


    ''' <summary>
    ''' Takes the general driver interface, so any driver exposing Utility.ErrorQuery can be passed.
    ''' </summary>
    Sub ReadInstrumentError(ByVal agDrvr As Ivi.Driver.Interop.IIviDriver)

        ' Seeding a nonzero code makes the Do While loop query at least once.
        Dim errValue As Object = 999
        Dim errMessage As Object = Nothing

        Console.WriteLine()
        ' The loop stops once ErrorQuery returns code 0, and that final zero entry is printed too.
        Do While (errValue <> 0)

            agDrvr.Utility.ErrorQuery(errValue, errMessage)

            Console.WriteLine("ErrorQuery: {0}, {1}", errValue, errMessage)

        Loop

    End Sub

End Module
