' Writes DXF entities as alternating group-code and value lines through the shared writer f, which
' must already be open. A polyline is built by calling WrtDXFPolyLine with nMode 1 once, then 2
' for each vertex, then 3.
Option Strict Off
Option Explicit On

Imports Intergraph.GeoMedia.PCmdMgr

Partial Public Class frmDxfExport
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Late bound under Option Strict Off; only WriteLine is called on it here.
	''' </summary>
	Dim f As Object
	
	Private Function WrtDXFLine(ByVal cLinienTyp As String, ByVal cLayer As String, ByVal cX1 As String, ByVal cY1 As String, ByVal cZ1 As String, ByVal cX2 As String, ByVal cY2 As String, ByVal cZ2 As String, ByVal cFarbe As String) As Boolean
		' A Z value of NULL, in any case or padded, becomes 0, so groups 30 and 31 stay numeric.
		If UCase(Trim(cZ1)) = "NULL" Then cZ1 = "0"
		If UCase(Trim(cZ2)) = "NULL" Then cZ2 = "0"
		
		f.WriteLine("0")
		f.WriteLine("LINE")
		f.WriteLine("6")
		f.WriteLine(cLinienTyp)
		f.WriteLine("8")
		f.WriteLine(cLayer)
		f.WriteLine("10")
		f.WriteLine(cX1)
		f.WriteLine("20")
		f.WriteLine(cY1)
		f.WriteLine("30")
		f.WriteLine(cZ1)
		f.WriteLine("11")
		f.WriteLine(cX2)
		f.WriteLine("21")
		f.WriteLine(cY2)
		f.WriteLine("31")
		f.WriteLine(cZ2)
		f.WriteLine("62")
		f.WriteLine(cFarbe)
	End Function
	
	Private Function WrtDXFPolyLine(ByVal nMode As Integer, ByVal cLinienTyp As String, ByVal cLayer As String, ByVal cX As String, ByVal cY As String, ByVal cZ As String, ByVal cFarbe As String) As Boolean
		If UCase(Trim(cZ)) = "NULL" Then cZ = "0"
		
		' Group 66 set to 1 announces that VERTEX entities follow; an nMode other than 1, 2 or 3
		' writes nothing.
		If nMode = 1 Then ' POLYLINIE START
			f.WriteLine("0")
			f.WriteLine("POLYLINE")
			f.WriteLine("8")
			f.WriteLine(cLayer)
			f.WriteLine("6")
			f.WriteLine(cLinienTyp)
			f.WriteLine("62")
			f.WriteLine(cFarbe)
			f.WriteLine("66")
			f.WriteLine("1")
		ElseIf nMode = 2 Then '- VERTEX
			f.WriteLine("0")
			f.WriteLine("VERTEX")
			f.WriteLine("8")
			f.WriteLine(cLayer)
			f.WriteLine("6")
			f.WriteLine(cLinienTyp)
			f.WriteLine("62")
			f.WriteLine(cFarbe)
			f.WriteLine("10")
			f.WriteLine(cX)
			f.WriteLine("20")
			f.WriteLine(cY)
			f.WriteLine("30")
			f.WriteLine(cZ)
		ElseIf nMode = 3 Then ' - SEQEND
			' SEQEND ends the vertex run.
			f.WriteLine("0")
			f.WriteLine("SEQEND")
			f.WriteLine("8")
			f.WriteLine(cLayer)
			f.WriteLine("6")
			f.WriteLine(cLinienTyp)
			f.WriteLine("62")
			f.WriteLine(cFarbe)
		End If
	End Function
End Class
