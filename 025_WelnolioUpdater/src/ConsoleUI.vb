''' <summary>
''' Writes coloured, prefixed status lines and progress bars that redraw in place on the console.
''' Each message writer sets a colour, writes one line and resets the colour inside a shared lock,
''' so output from different threads does not mix colours. The two progress renderers rewrite the
''' current line by moving the cursor back to column zero without writing a newline. They share
''' _lastProgressLength, which lets an extraction bar blank out leftover characters from a longer
''' line drawn just before it.
''' </summary>
Public Module ConsoleUI

    ''' <summary>
    ''' Shared by every writer except the banner, so a colour change, its write and the reset happen
    ''' as one unit.
    ''' </summary>
    Private ReadOnly _lock As New Object()
    ''' <summary>
    ''' Holds the length of the last progress line written. Only the extraction renderer reads it,
    ''' to decide how much padding is needed.
    ''' </summary>
    Private _lastProgressLength As Integer = 0

    Public Sub PrintBanner()
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine()
        Console.WriteLine("  +======================================================+")
        Console.WriteLine("  |                WELNOLIO   Auto   Updater                |")
        Console.WriteLine("  |       Update Checker and Automatic Installer         |")
        Console.WriteLine("  +======================================================+")
        Console.ResetColor()
        Console.WriteLine()
    End Sub

    Public Sub PrintInfo(message As String)
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.White
            Console.WriteLine("  [INFO]  " & message)
            Console.ResetColor()
        End SyncLock
    End Sub

    Public Sub PrintSuccess(message As String)
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("  [OK]  " & message)
            Console.ResetColor()
        End SyncLock
    End Sub

    Public Sub PrintWarning(message As String)
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.Yellow
            Console.WriteLine("  [WARN]  " & message)
            Console.ResetColor()
        End SyncLock
    End Sub

    Public Sub PrintError(message As String)
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("  [ERROR] " & message)
            Console.ResetColor()
        End SyncLock
    End Sub

    Public Sub PrintStep(stepText As String)
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.DarkCyan
            Console.WriteLine("  >> " & stepText)
            Console.ResetColor()
        End SyncLock
    End Sub

    Public Sub PrintSeparator()
        SyncLock _lock
            Console.ForegroundColor = ConsoleColor.DarkGray
            Console.WriteLine("  " & New String("-"c, 54))
            Console.ResetColor()
        End SyncLock
    End Sub

    Private ReadOnly CharFull As Char = ChrW(&H2588)   ' FULL BLOCK
    Private ReadOnly CharEmpty As Char = ChrW(&H2591)   ' LIGHT SHADE

    Public Sub UpdateProgressBar(percent As Integer, downloaded As Long, total As Long)
        Dim barWidth As Integer = 36
        ' Scales percent to 36 cells and caps the result, so 50 gives 18 filled and 18 empty
        ' cells, and 150 still gives 36.
        Dim filled As Integer = CInt(Math.Min(barWidth, barWidth * percent / 100.0))
        Dim empty As Integer = barWidth - filled

        Dim barPart As String = New String(CharFull, filled) & New String(CharEmpty, empty)
        Dim dlMb As Double = downloaded / (1024.0 * 1024.0)
        Dim sizeStr As String
        ' A total of zero or less means the size is unknown, so only the downloaded amount is
        ' shown; 5242880 bytes gives "5.0 MB".
        If total > 0 Then
            Dim totMb As Double = total / (1024.0 * 1024.0)
            sizeStr = $"{dlMb:F1}/{totMb:F1} MB"
        Else
            sizeStr = $"{dlMb:F1} MB"
        End If

        Dim pctStr As String = percent.ToString().PadLeft(3)
        ' The size text is padded to 18 characters so a shorter value still covers the one drawn
        ' before it.
        Dim fullLine As String = $"  [{barPart}] {pctStr}%  {sizeStr.PadRight(18)}"
        _lastProgressLength = fullLine.Length

        SyncLock _lock
            ' Moving back to column zero without a newline makes each call overwrite the same
            ' line. The caller must end the line once the bar is finished.
            Console.CursorLeft = 0
            Console.ForegroundColor = ConsoleColor.Cyan
            Console.Write(fullLine)
            Console.ResetColor()
        End SyncLock
    End Sub


    ''' <summary>Renders a coloured extraction progress bar in-place on the console line.</summary>
    Public Sub UpdateExtractionProgress(done As Integer, total As Integer, currentFile As String)

        ' Shorten very long paths
        Dim displayFile As String
        ' Keeps the last 27 characters behind "...", so a long path shows as exactly 30
        ' characters.
        If currentFile.Length > 30 Then
            displayFile = "..." & currentFile.Substring(currentFile.Length - 27)
        Else
            displayFile = currentFile
        End If

        Dim fullLine As String
        If total > 0 Then
            ' For example, 45 of 120 gives 37.5, which CInt rounds to 38. That fills 11 of the 30
            ' cells, since 11.4 rounds down.
            Dim percent As Integer = CInt(Math.Min(100.0, done * 100.0 / total))
            Dim barWidth As Integer = 30
            Dim filled As Integer = CInt(Math.Min(barWidth, barWidth * percent / 100.0))
            Dim barPart As String = New String(CharFull, filled) & New String(CharEmpty, barWidth - filled)
            Dim doneStr As String = done.ToString().PadLeft(4)
            Dim totalStr As String = total.ToString().PadRight(4)
            fullLine = $"  [{barPart}] {doneStr}/{totalStr}  {displayFile.PadRight(30)}"
        Else
            Dim doneStr As String = done.ToString().PadLeft(4)
            ' When the total is zero or less, only the count is shown, which also avoids dividing
            ' by zero.
            fullLine = $"  Extracting [{doneStr}] {displayFile.PadRight(40)}"
        End If

        ' Pad to the length of the last rendered bar so that any leftover
        ' characters from an earlier, longer line are overwritten cleanly.
        Dim paddedLine As String = fullLine.PadRight(Math.Max(fullLine.Length, _lastProgressLength))
        ' The unpadded length is stored, so padding only clears what the most recent line left
        ' behind.
        _lastProgressLength = fullLine.Length

        SyncLock _lock
            Console.CursorLeft = 0
            Console.ForegroundColor = ConsoleColor.DarkYellow
            Console.Write(paddedLine)
            Console.ResetColor()
        End SyncLock
    End Sub

End Module
