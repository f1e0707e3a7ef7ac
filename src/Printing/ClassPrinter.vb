Imports System.IO
Imports System.Text

Namespace Printing
''' <summary>
''' Text and ESC/POS building blocks for the slips of a 42-character POS printer. The slip SQL runs
''' on LocalDB, the local database that the program hands in; the finished slip goes as bytes to
''' the printer port.
''' </summary>
Public Class ClassPrinter
    ''' <summary>
    ''' Settings that the program sets.
    ''' </summary>
    Public Shared PRINTFOLDER$ = ClassSettings.GetDataPath()
    Public Shared PRINTER_PORT$ = "LPT1"
    Public Shared HW_CONFIG As Integer = 0
    Public Shared HIDE_ADDRESS As Boolean = False
    Public Shared logoImage As Image
    Public Shared LocalDB As IDbConnection

    Public PRINT_FILENAME$ = PRINTFOLDER & "RD2.POS"

    Public Const LINE_WIDTH As Integer = 42
    Public Const LF As String = vbLf
    Private Const ESC As String = ChrW(27)
    Private Const GS As String = ChrW(29)
    ''' <summary>
    ''' Latin-1: one byte a character, as the printer takes the text.
    ''' </summary>
    Private Shared ReadOnly OneByteEncoding As Encoding = Encoding.GetEncoding(28591)
    ''' <summary>
    ''' Feeds the paper past the cutter and cuts it.
    ''' </summary>
    Public Const Tear As String = GS & "VB" & ChrW(0)
    ''' <summary>
    ''' Kicks the cash drawer on pin 2.
    ''' </summary>
    Public Const OPEN_CASSA As String = ESC & "p" & ChrW(0) & ChrW(25) & ChrW(250)

    ''' <summary>
    ''' The first column of each row, at most maxRows rows, each followed by vbCrLf. A Null value
    ''' adds nothing.
    ''' </summary>
    Public Function SqlToText(ByVal sql$, ByVal maxRows As Integer) As String
        Dim result As New StringBuilder
        Using cmd = LocalDB.CreateCommand()
            cmd.CommandText = sql
            Using reader = cmd.ExecuteReader()
                Dim rows = 0
                While rows < maxRows AndAlso reader.Read()
                    rows += 1
                    If Not reader.IsDBNull(0) Then result.Append(Convert.ToString(reader.GetValue(0)) & vbCrLf)
                End While
            End Using
        End Using
        Return result.ToString
    End Function

    ''' <summary>
    ''' The text without its line break, centred on the slip line, ending the line.
    ''' </summary>
    Public Function Center(ByVal text$) As String
        text = text.Replace(vbCr, "").Replace(vbLf, "")
        Return Space(Math.Max(0, (LINE_WIDTH - text.Length) \ 2)) & text & vbCrLf
    End Function

    ''' <summary>
    ''' The label, padded to width when width is above 0.
    ''' </summary>
    Public Function t(ByVal text$, ByVal width As Integer) As String
        If width > 0 Then Return text.PadRight(width)
        Return text
    End Function

    ''' <summary>
    ''' A CODE128 barcode of the code, its digits printed below it.
    ''' </summary>
    Public Function PrintBC(ByVal code$) As String
        Return GS & "h" & ChrW(80) & GS & "H" & ChrW(2) & GS & "k" & ChrW(73) & ChrW(code.Length + 2) & "{B" & code
    End Function

    ''' <summary>
    ''' Writes the slip text into the file, one byte a character.
    ''' </summary>
    Public Sub WriteFile(ByVal fileName$, ByVal text$)
        File.WriteAllBytes(fileName, OneByteEncoding.GetBytes(text))
    End Sub

    ''' <summary>
    ''' Sends the file's bytes to the printer, PRINTER_PORT unless a printer is given.
    ''' </summary>
    Public Sub PrintFile(ByVal fileName$, ByVal printer$)
        SendToPort(File.ReadAllBytes(fileName), If(printer, PRINTER_PORT))
    End Sub

    Public Sub OpenKassa()
        SendToPort(OneByteEncoding.GetBytes(OPEN_CASSA), PRINTER_PORT)
    End Sub

    Private Shared Sub SendToPort(ByVal data As Byte(), ByVal port$)
        Using s As New FileStream(port, FileMode.Append, FileAccess.Write)
            s.Write(data, 0, data.Length)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the image as an ESC/POS raster image (GS v 0, one bit a pixel, dark pixels printed)
    ''' into fileName under PRINTFOLDER, and prints it when print is set.
    ''' </summary>
    Public Sub LoadImageToPOSPrinter(ByVal image As Image, ByVal print As Boolean, ByVal fileName$)
        Dim bmp As New Bitmap(image)
        Dim bytesPerRow = (bmp.Width + 7) \ 8
        Dim raster As New StringBuilder(GS & "v0" & ChrW(0) & ChrW(bytesPerRow Mod 256) & ChrW(bytesPerRow \ 256) & ChrW(bmp.Height Mod 256) & ChrW(bmp.Height \ 256))
        For y = 0 To bmp.Height - 1
            For xByte = 0 To bytesPerRow - 1
                Dim bits = 0
                For bit = 0 To 7
                    Dim x = xByte * 8 + bit
                    If x < bmp.Width Then
                        Dim pixel = bmp.GetPixel(x, y)
                        If pixel.A > 127 AndAlso pixel.GetBrightness < 0.5 Then bits = bits Or (&H80 >> bit)
                    End If
                Next
                raster.Append(ChrW(bits))
            Next
        Next
        WriteFile(PRINTFOLDER & fileName, raster.ToString)
        If print Then PrintFile(PRINTFOLDER & fileName, Nothing)
    End Sub
End Class
End Namespace
