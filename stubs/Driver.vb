' Stand-in for the 34401 IVI driver and the IVI driver interface (Windows COM code, not to be had here).
' It serves simulation only (Simulate=true): a simulated 34401A, fresh at each Initialize.
Namespace Ivi.Driver.Interop
    Public Interface IIviDriver
        ReadOnly Property Utility As IIviDriverUtility
    End Interface

    Public Interface IIviDriverUtility
        Sub ErrorQuery(ByRef errorCode As Integer, ByRef errorMessage As String)
    End Interface
End Namespace

Namespace Agilent.Agilent34401.Interop
    Public Class Agilent34401
        Implements IIviDriver, IIviDriverUtility

        Public ReadOnly Property Identity As New Identity
        Public ReadOnly Property DCVoltage As New DCVoltage With {.dmm = Me}
        Public ReadOnly Property Trigger As New Trigger With {.MultiPoint = New MultiPoint With {.dmm = Me}}
        Public ReadOnly Property Measurement As New Measurement With {.dmm = Me}
        Public Property Initialized As Boolean
        Friend bound As Double, count As Integer, errors As Queue(Of (Integer, String))

        Public Sub Initialize(resourceName As String, idQuery As Boolean, reset As Boolean, optionString As String)
            If Not optionString.Split(","c).Any(Function(o) LCase(o.Replace(" ", "")) = "simulate=true") Then
                ' Anything but Simulate=true makes this stub throw, whereas the real driver opens
                ' a session with the instrument at resourceName.
                Throw New IO.IOException("No instrument at " & resourceName & ": only Simulate=true is served here")
            End If
            bound = 1 : count = 1 : errors = New Queue(Of (Integer, String))
            Identity.InstrumentModel = "34401A"
            Identity.InstrumentFirmwareRevision = "1.0-sim"
            Initialized = True
        End Sub

        Public Sub Close()
            Initialized = False
        End Sub

        Private ReadOnly Property Utility As IIviDriverUtility = Me Implements IIviDriver.Utility

        Private Sub ErrorQuery(ByRef errorCode As Integer, ByRef errorMessage As String) Implements IIviDriverUtility.ErrorQuery
            Dim entry = If(errors.Count > 0, errors.Dequeue(), (0, "No error"))
            errorCode = entry.Item1
            errorMessage = entry.Item2
        End Sub
    End Class

    Public Class Identity
        Public ReadOnly Property Identifier As String = "Agilent34401"
        Public ReadOnly Property Revision As String = "1.0"
        Public ReadOnly Property Description As String = "34401 driver stand-in, simulation only"
        Public Property InstrumentModel As String
        Public Property InstrumentFirmwareRevision As String
    End Class

    Public Class DCVoltage
        Friend dmm As Agilent34401

        ''' <summary>
        ''' The resolution argument is ignored here, whereas the real driver sends it to the
        ''' instrument.
        ''' </summary>
        Public Sub Configure(range As Double, resolution As Double)
            dmm.bound = If(range > 0, range, 1)
        End Sub
    End Class

    Public Class Trigger
        Public Property MultiPoint As MultiPoint
    End Class

    Public Class MultiPoint
        Friend dmm As Agilent34401

        Public Property Count As Integer
            Get
                Return dmm.count
            End Get
            Set(value As Integer)
                If value < 1 OrElse value > 50000 Then
                    dmm.errors.Enqueue((-222, "Data out of range"))
                Else
                    dmm.count = value
                End If
            End Set
        End Property
    End Class

    Public Class Measurement
        Friend dmm As Agilent34401

        ''' <summary>
        ''' The maxTimeMilliseconds argument is ignored, and the readings are random values between
        ''' minus and plus the configured bound rather than measured ones.
        ''' </summary>
        Public Sub ReadMultiPoint(maxTimeMilliseconds As Integer, ByRef readings As Double())
            readings = Enumerable.Range(0, dmm.count).Select(Function(i) dmm.bound * (2 * Random.Shared.NextDouble() - 1)).ToArray()
        End Sub
    End Class
End Namespace
