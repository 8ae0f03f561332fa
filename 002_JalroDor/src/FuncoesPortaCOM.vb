''' <summary>
''' The reader's serial port. Incoming bytes become hex text in sLeitura and in DisplayWindow.
''' </summary>
Public Class FuncoesPortaCOM
    Public Enum TransmissionType
        Hex
    End Enum

    ''' <summary>
    ''' Shared by every instance. The reader thread only adds to it through BeginInvoke on the
    ''' form's thread, so it is never written from two threads at once.
    ''' </summary>
    Public Shared sLeitura As String = ""
    Private comPort As New SerialPort()

    Public Property Parity As String
    Public Property StopBits As String
    Public Property DataBits As String
    Public Property BaudRate As String
    Public Property PortName As String
    Public Property CurrentTransmissionType As TransmissionType
    Public Property DisplayWindow As RichTextBox

    ''' <summary>
    ''' Any failure returns False and drops the exception, including a bad number or name and a port
    ''' that is busy or missing. BaudRate "9600" becomes 9600 through CInt.
    ''' </summary>
    Public Function OpenPort() As Boolean
        Try
            If comPort.IsOpen Then comPort.Close()
            comPort.BaudRate = CInt(BaudRate)
            comPort.DataBits = CInt(DataBits)
            ' Enum.Parse is case-sensitive, so StopBits and Parity must be exact enum names such
            ' as "One" or "None". These are what SetStopBitValues and SetParityValues put in the
            ' combos.
            comPort.StopBits = [Enum].Parse(GetType(IO.Ports.StopBits), StopBits)
            comPort.Parity = [Enum].Parse(GetType(IO.Ports.Parity), Parity)
            comPort.PortName = PortName
            comPort.Open()
            ' Mono never raises DataReceived, so a background thread reads the port on every system.
            Dim leitura As New Threading.Thread(AddressOf LePorta) With {.IsBackground = True}
            leitura.Start()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub ClosePort()
        If comPort.IsOpen Then comPort.Close()
    End Sub

    Private Sub LePorta()
        Dim buffer(1023) As Byte
        Try
            Do
                ' Read blocks until at least one byte arrives. A return of 0 means end of stream.
                Dim lidos As Integer = comPort.BaseStream.Read(buffer, 0, buffer.Length)
                If lidos = 0 Then Exit Do
                ' Bytes 0x0A and 0xFF give "0A-FF", and then "0AFF": two hex digits per byte.
                Dim sHex As String = BitConverter.ToString(buffer, 0, lidos).Replace("-", "")
                ' sLeitura is filled on the form's thread, where TextChanged takes and empties it.
                DisplayWindow.BeginInvoke(Sub()
                                              sLeitura &= sHex
                                              DisplayWindow.AppendText(sHex)
                                          End Sub)
            Loop
        Catch
        End Try
    End Sub

    Public Function HexToByte(ByVal sHex As String) As Byte()
        ' "0AFF" gives {10, 255}. An odd length ignores the last digit, an empty string gives an
        ' empty array, and non-hex text throws FormatException.
        Dim bytes(sHex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(sHex.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    Public Sub SetPortNameValues(ByVal obj As ComboBox)
        ' Items are added without clearing, so a second call lists each port twice.
        obj.Items.AddRange(SerialPort.GetPortNames())
    End Sub

    Public Sub SetParityValues(ByVal obj As ComboBox)
        obj.Items.AddRange([Enum].GetNames(GetType(IO.Ports.Parity)))
    End Sub

    Public Sub SetStopBitValues(ByVal obj As ComboBox)
        obj.Items.AddRange([Enum].GetNames(GetType(IO.Ports.StopBits)))
    End Sub
End Class
