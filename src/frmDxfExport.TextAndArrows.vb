' Writes DXF TEXT entities and small arrowheads as group-code and value line pairs into the form's
' stream f, which must be open before any of these run. ExportText turns every line break in a
' label into the Exchg separator, then splits the label and calls WrtDXFText once per piece,
' moving each further piece by dTextversatz in Y. WrtDXFText turns a nine-position alignment code
' into DXF horizontal and vertical justification. FliessPfeil draws a two-stroke chevron at a
' segment's midpoint through WrtDXFLine on the "Pfeil" layer.
Imports PBasic.BaseUtils
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions



Partial Public Class frmDxfExport
    Inherits System.Windows.Forms.Form



#Region " WRITE DXF TEXT "

    ''' <summary>
    ''' Emits one TEXT entity: each DXF group code goes on its own line, followed by its value on
    ''' the next line.
    ''' </summary>
    Private Function WrtDXFText(ByVal cText As String, ByVal cLayer As String, _
                          ByVal cX1 As String, ByVal cY1 As String, ByVal cFarbe As String, _
                          ByVal cAusrichtung As String, ByVal cLage As String, _
                          ByVal cTH As String, ByVal Alignment As Integer) As Boolean

        f.WriteLine("0")
        f.WriteLine("TEXT")
        f.WriteLine("1")
        f.WriteLine(cText)
        f.WriteLine("8")
        f.WriteLine(cLayer)

        f.WriteLine("10")
        f.WriteLine(cX1)
        f.WriteLine("20")
        f.WriteLine(cY1)

        ' The alignment point (11/21) gets the same coordinates as the insertion point, because
        ' DXF places justified text (nonzero 72/73) by the alignment point, so the anchor stays
        ' put for every justification.
        f.WriteLine("11")
        f.WriteLine(cX1)
        f.WriteLine("21")
        f.WriteLine(cY1)


        ' Group 40 is the text height, 50 the rotation in degrees and 62 the colour number.
        f.WriteLine("40")
        f.WriteLine(cTH)

        f.WriteLine("50")
        f.WriteLine(cLage)

        f.WriteLine("62")
        f.WriteLine(cFarbe)

        ' 72 chooses left, center or right (0, 1, 2), and 73 chooses bottom, middle or top (1, 2,
        ' 3); codes 0-2 give middle, 4-6 give top and 8-10 give bottom, each row ordered center,
        ' left, right, so 5 gives 72=0 and 73=3 (top left). Any other code, including 3 and 7,
        ' gives baseline left.
        If Alignment = 0 Then
            f.WriteLine("72")
            f.WriteLine("1")
            f.WriteLine("73")
            f.WriteLine("2")
        ElseIf Alignment = 1 Then
            f.WriteLine("72")
            f.WriteLine("0")
            f.WriteLine("73")
            f.WriteLine("2")
        ElseIf Alignment = 2 Then
            f.WriteLine("72")
            f.WriteLine("2")
            f.WriteLine("73")
            f.WriteLine("2")
        ElseIf Alignment = 4 Then
            f.WriteLine("72")
            f.WriteLine("1")
            f.WriteLine("73")
            f.WriteLine("3")
        ElseIf Alignment = 5 Then
            f.WriteLine("72")
            f.WriteLine("0")
            f.WriteLine("73")
            f.WriteLine("3")
        ElseIf Alignment = 6 Then
            f.WriteLine("72")
            f.WriteLine("2")
            f.WriteLine("73")
            f.WriteLine("3")
        ElseIf Alignment = 8 Then
            f.WriteLine("72")
            f.WriteLine("1")
            f.WriteLine("73")
            f.WriteLine("1")
        ElseIf Alignment = 9 Then
            f.WriteLine("72")
            f.WriteLine("0")
            f.WriteLine("73")
            f.WriteLine("1")
        ElseIf Alignment = 10 Then
            f.WriteLine("72")
            f.WriteLine("2")
            f.WriteLine("73")
            f.WriteLine("1")
        Else
            f.WriteLine("72")
            f.WriteLine("0")
            f.WriteLine("73")
            f.WriteLine("0")
        End If

    End Function

    ''' <summary>
    ''' Draws an open arrowhead whose tip is at the segment's midpoint and points toward (x2,y2);
    ''' its two strokes are one unit long along the segment and spread 0.25 to each side.
    ''' </summary>
    Private Sub FliessPfeil(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Dim Abst As Double
        Dim Verz As Double = 0
        Dim xv, yv As Double
        Dim Elev As Double = 0
        Dim xdreieck1 As Double
        Dim ydreieck1 As Double

        Dim dBeta As Double
        Dim dTop1, dTop2, dTop3, dTop4, dTop5, dTop6 As Double

        Abst = Math.Sqrt(quadrat(x1 - x2) + quadrat(y1 - y2))
        ' A zero-length segment draws nothing, which also keeps the division by Abst below from
        ' dividing by zero.
        If Abst > 0 Then
            If x2 <> x1 Then
                If x2 - x1 = 0 Then
                    If y2 > y1 Then
                        dBeta = 1.570796325
                    End If
                    If y2 < y1 Then
                        dBeta = -1.570796325
                    End If
                    If y2 = y1 Then
                        dBeta = 0
                    End If
                Else
                    dBeta = Math.Atan((y2 - y1) / (x2 - x1))

                End If
            Else
                If y2 > y1 Then
                    dBeta = 1.570796325
                End If
                If y2 < y1 Then
                    dBeta = -1.570796325
                End If
                If y2 = y1 Then
                    dBeta = 0
                End If
            End If

            If x2 < x1 Then
                dBeta = dBeta + 3.14159265
            End If

            ' Unit direction vector; with Verz and Elev at 0 the tip stays exactly at the
            ' midpoint.
            xv = (x2 - x1) / Abst
            yv = (y2 - y1) / Abst
            xdreieck1 = xv * Verz + (x1 + x2) / 2
            ydreieck1 = yv * Verz + (y1 + y2) / 2
            If Elev <> 0 Then
                If xv < 0 Then
                    xdreieck1 = yv * Elev + xdreieck1
                    ydreieck1 = -xv * Elev + ydreieck1
                Else
                    xdreieck1 = -yv * Elev + xdreieck1
                    ydreieck1 = xv * Elev + ydreieck1
                End If
            End If

            ' Point one unit back from the tip along the segment, shared by both strokes.
            dTop2 = (-xv) * (1) + xdreieck1
            dTop5 = (-yv) * (1) + ydreieck1
            dTop1 = ((-xv - xv) * 1) + xdreieck1
            dTop4 = ((-yv - yv) * 1) + ydreieck1

            ' Rescales to a quarter and flips the x sign, so (yv, xv) is a perpendicular of length
            ' 0.25.
            xv = (-xv) * 0.25 * 1
            yv = (yv) * 0.25 * 1
            dTop3 = ((-xv) * 0.25 * 1)
            dTop6 = ((yv) * 0.25 * 1)


            ' Example: (0,0)-(4,0) gives tip (2,0) and stroke ends (1,-0.25) and (1,0.25).
            WrtDXFLine("CONTINUOUS", "Pfeil", Str(xdreieck1), Str(ydreieck1), Str(0), Str(yv + dTop2), Str(xv + dTop5), Str(0), clWeiss)
            WrtDXFLine("CONTINUOUS", "Pfeil", Str(xdreieck1), Str(ydreieck1), Str(0), Str(-yv + dTop2), Str(-xv + dTop5), Str(0), clWeiss)
        End If

    End Sub

    Private Function ExportText(ByVal cLayer As String, ByVal cText As String, ByVal dGKR As Double, ByVal dGKH As Double, ByVal dRotation As Double, ByVal Alignment As Integer, ByVal dTextversatz As Double) As Boolean
        Dim Z As Integer

        Z = 0
        ' CrLf is replaced first so each Windows line break becomes one separator; replacing vbCr
        ' first would leave two and add an empty line.
        While InStr(1, cText, CrLf) > 0
            cText = ReplaceChar(cText, CrLf, Exchg)

        End While

        While InStr(1, cText, vbCr) > 0
            cText = ReplaceChar(cText, vbCr, Exchg)

        End While

        While InStr(1, cText, vbLf) > 0
            cText = ReplaceChar(cText, vbLf, Exchg)

        End While


        ' Each Exchg splits off one TEXT entity. Text with no breaks, or empty text, still writes
        ' exactly one entity, and a trailing break writes an empty last one.
        Dim I As Integer = InStr(1, cText, Exchg)
        Dim cText2 As String
        While I > 0
            cText2 = Mid(cText, I + 1, cText.Length)
            cText = Mid(cText, 1, I - 1)
            ' Line Z is placed at dGKH + Z*dTextversatz, so dGKH=100 and dTextversatz=-0.5 give
            ' 100, 99.5 and 99, each with fixed height 0.4 in light blue.
            WrtDXFText(cText, cLayer, Str(dGKR), Str(dGKH + (Z * dTextversatz)), clHellBlau, "0", Str(dRotation), "0.4", Alignment)
            Z = Z + 1
            cText = cText2
            I = InStr(1, cText, Exchg)
        End While
        ' Writes what follows the last separator, or the whole text if it had none.
        WrtDXFText(cText, cLayer, Str(dGKR), Str(dGKH + (Z * dTextversatz)), clHellBlau, "0", Str(dRotation), "0.4", Alignment)
    End Function

#End Region


End Class
