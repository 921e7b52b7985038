' Parses command-line flags into input and output paths, grid width, block origin and block size,
' checks them, then extracts a square block of elevations. The whole input is read into one
' space-separated string and split into a flat array, so each value is found by the row-major
' index x + csize*y. The block's values are appended row by row into one string, which is written
' to the output file. Every failed check goes through ErrorHandler, which waits for a key and ends
' the program.
Imports System.Console
Imports System.IO

Module Program
    Sub Main(args As String())

        Dim fi As String = "not_a_file.txt"
        Dim fo As String = "default output.txt"
        Dim csize As Integer = 500
        Dim x0 As Integer = 0
        Dim y0 As Integer = 0
        Dim size As Integer = 25
        Dim skip As Integer = 0
        Dim values() As String
        Dim output As String

        ' skip counts how many of the following arguments belong to the flag just read, so they are
        ' skipped instead of being parsed as flags; for example, -pos 10 20 skips two. A flag
        ' without all of its values goes to Case Else and is reported.
        For j = 0 To UBound(args)
            If skip > 0 Then
                skip -= 1
                Continue For
            End If
            Select Case If(j + If(args(j) = "-pos", 2, 1) > UBound(args), "", args(j))
                Case "-i"
                    fi = args(j + 1)
                    skip = 1
                Case "-o"
                    fo = args(j + 1)
                    skip = 1
                Case "-c"
                    csize = args(j + 1)
                    skip = 1
                Case "-pos"
                    x0 = args(j + 1)
                    y0 = args(j + 2)
                    skip = 2
                Case "-s"
                    size = args(j + 1)
                    skip = 1
                ' An unknown argument is reported, and parsing goes on after a key press.
                Case Else
                    Console.WriteLine("Argument: " & j & " " & args(j) & "cannot been read")
                    Console.ReadKey()
            End Select
        Next

        If Not CheckFileExists(fi) Then ErrorHandler("NoInputFile")
        If size > csize Or size < 1 Then ErrorHandler("Range")
        ' The block must fit inside the grid: with csize 500 and size 25, x0 and y0 may each range
        ' from 0 to 475.
        If x0 > (csize - size) Then ErrorHandler("Range")
        If x0 < 0 Then ErrorHandler("Range")
        If y0 > (csize - size) Then ErrorHandler("Range")
        If y0 < 0 Then ErrorHandler("Range")

        WriteLine("Extracting ..." & vbNewLine &
                  "Input file: " & fi & vbNewLine &
                  "Size of original file: " & csize & " columns" & vbNewLine &
                  "Extract from position: x:" & x0 & ", y:" & y0 & vbNewLine &
                  "Size of extract: " & size & "x " & size & " elevations" & vbNewLine &
                  "Please wait ...")

        output = ""
        values = Split(OpenFile(fi), " ")

        For y = y0 To (y0 + (size - 1))
            For x = x0 To x0 + (size - 1)
                ' Row-major lookup: with csize 500, x 3 and y 2, this reads values(1003).
                output = output & values(x + (csize * y)) & " "
            Next
        Next

        WriteToFile(fo, output)
        WriteLine("Wrote " & Len(output) & " Characters to " & fo)
        ReadKey()

    End Sub

    Function CheckFileExists(ByVal filename As String) As Boolean

        If Dir(filename) = "" Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Every call ends the program through End, and an unmatched code ends it without a message.
    ''' </summary>
    Sub ErrorHandler(err As String)

        Select Case err
            Case "NoInputFile" : WriteLine("Invalid Input File or Location") : ReadKey()
            Case "Invalid Output" : WriteLine("Invalid Output File or Location") : ReadKey()
            Case "Range" : WriteLine("Dimensions out of range") : ReadKey()
        End Select
        End

    End Sub

    Public Function OpenFile(ByVal filepath As String) As String
        Dim output As String = ""
        Using sr As StreamReader = File.OpenText(filepath)
            Do While Not sr.EndOfStream
                ' The space after each line keeps the last value of one row apart from the first
                ' value of the next when Split runs on spaces.
                output = output & sr.ReadLine() & " "
            Loop
        End Using
        OpenFile = output
    End Function

    Public Sub WriteToFile(path As String, output As String)
        Try
            ' False overwrites an existing file, and any failure ends the program through
            ' ErrorHandler.
            Using sw As StreamWriter = New StreamWriter(path, False)
                sw.Write(output)
            End Using
        Catch ex As Exception
            ErrorHandler("Invalid Output")
        End Try
    End Sub

End Module
