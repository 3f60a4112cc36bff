''' <summary>
''' Does the host's part: hands every byte from standard input to clsConsole and prints what it
''' reports. On a rig, the console's serial device, set to 9600 baud raw with stty, is piped in.
''' </summary>
Module Program
    Sub Main()
        Dim board As New ScoreboardConsole.clsConsole
        Console.WriteLine(board.ConsoleDescription & " at " & board.SerialBaudRate & " baud")
        AddHandler board.DataEvent, Sub(name) Console.WriteLine("DataEvent: " & name)
        AddHandler board.ChangeDrawSpeed, Sub(highSpeed) Console.WriteLine("ChangeDrawSpeed: " & highSpeed)
        AddHandler board.DataReady,
            Sub(fields)
                Dim shown = Enumerable.Range(0, fields.Length).Where(Function(i) fields(i) <> "#" AndAlso fields(i) <> "")
                Console.WriteLine("DataReady: " & String.Join(" ", shown.Select(Function(i) board.AvailableDataFields(i) & "=" & fields(i))))
            End Sub
        Using input = Console.OpenStandardInput()
            Dim b As Integer = input.ReadByte()
            Do While b >= 0
                board.PassByte(CByte(b))
                b = input.ReadByte()
            Loop
        End Using
    End Sub
End Module
