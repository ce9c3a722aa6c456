' Estimates the camera viewpoint of a photographed go board and converts points between photo
' pixels, a normalized plane (x from -1 to 1, y from -LO to LO) and grid coordinates from 0 to
' NN1. PdVMain derives a skew from four centre estimates, then runs a bisection over an elevation
' angle and a distance. It builds each candidate with PdVIpotetico and scores it by projecting the
' four plane corners through PdVFotoDaPianta and PdVProiezione, comparing their angles with those
' of the Goban corners. The PdV routines read the shared Goban corners, NN1, NodoGeometrico and
' picFoto.Image, so these must be set first. The other routines fit grid lines to FotoBN by least
' squares, check the rules choice, reset game state, clean the temp folder and recalibrate a moved
' corner.
Imports System.IO
Imports System.Math

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Returns the direction of S1→S2 minus that of E1→E2. Each direction is Atan, shifted by ±PI
	''' into (-PI, PI] when X is negative; for example (-1,1) gives -PI/4+PI = 3PI/4. A vertical
	''' vector gets Sign(Y)*PiQuarti(2) and a zero vector gets 0. The difference is not wrapped, so
	''' it can span (-2PI, 2PI).
	''' </summary>
	Private Function PdVAngolo(ByVal S2 As PointF, ByVal S1 As PointF, ByVal E2 As PointF, ByVal E1 As PointF) As Double
		Dim Angolo As Double
		Dim Sorgente As New PointF(S2.X - S1.X, S2.Y - S1.Y)
		Dim ASorg As Double = 0
		Dim Destin As New PointF(E2.X - E1.X, E2.Y - E1.Y)
		Dim ADest As Double = 0

		Try
			If Sorgente.X > 0 Then
				ASorg = Atan(Sorgente.Y / Sorgente.X)
			ElseIf Sorgente.X < 0 Then
				ASorg = Atan(Sorgente.Y / Sorgente.X) + PI * IIf(Sorgente.Y < 0, -1, 1)
			Else
				ASorg = Sign(Sorgente.Y) * PiQuarti(2)
			End If
			If Destin.X > 0 Then
				ADest = Atan(Destin.Y / Destin.X)
			ElseIf Destin.X < 0 Then
				ADest = Atan(Destin.Y / Destin.X) + PI * IIf(Destin.Y < 0, -1, 1)
			Else
				ADest = Sign(Destin.Y) * PiQuarti(2)
			End If
		Catch ex As Exception
		End Try
		Angolo = ASorg - ADest

		Return Angolo
	End Function

	''' <summary>
	''' Cross-ratio that maps Zero to 0, Uno to 1 and Infinito to infinity; Zero=0, Uno=1,
	''' Infinito=2 and P=0.5 give (0.5*-1)/(-1.5*1) = 1/3.
	''' </summary>
	Private Function PdVBirapporto(ByVal P As Double, ByVal Uno As Double, ByVal Zero As Double, ByVal Infinito As Double) As Double
		'   (0;0)---(Zero;Uno)
		'      |     /  
		'      |    /
		'      |   /
		'      | P/
		'      |  /
		'      | / 
		'      |/  
		'(Infinito;Infinito)
		'Zero < P < Infinito
		'Infinito < Uno
		Dim R As Double

		Try
			R = ((P - Zero) * (Uno - Infinito)) / ((P - Infinito) * (Uno - Zero))
		Catch exc As Exception
			R = Infinito
		End Try
		Return R
	End Function

	''' <summary>
	''' Shifts the centred, Y-up result of PdVProiezione to the image centre and flips Y; on an
	''' 800x600 image a projection of (10, 20) becomes (410, 280).
	''' </summary>
	Private Function PdVFotoDaPianta(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef P As Point7D) As PointF
		Dim Prima As PointF
		Dim Seconda As PointF

		Prima = PdVProiezione(x, y, z, P)
		Seconda.X = picFoto.Image.Width / 2 + Prima.X
		Seconda.Y = picFoto.Image.Height / 2 - Prima.Y
		Return Seconda
	End Function

	Private Function PdVGobanDaFoto(ByVal Foto As PointF, ByVal LO As Double) As PointF
		Dim Pianta As PointF
		Dim x, y As Double
		Dim EstSW As PointF = DuRette(Goban(NN1, NN1), Goban(NN1, 0), Goban(0, NN1), Goban(0, 0))
		Dim EstNW As PointF = DuRette(Goban(NN1, NN1), Goban(0, NN1), Goban(NN1, 0), Goban(0, 0))

		' EstSW and EstNW serve as the Infinito references of two cross-ratios, with
		' NodoGeometrico(0) as Zero. The X cross-ratio, scaled by LO, becomes plane y, and the Y
		' cross-ratio becomes plane x.
		y = LO * PdVBirapporto(DuRette(EstSW, Foto, NodoGeometrico(0), EstNW).X, _
					  NodoGeometrico(2).X, NodoGeometrico(0).X, EstNW.X)
		x = PdVBirapporto(DuRette(EstNW, Foto, NodoGeometrico(0), EstSW).Y, _
					  NodoGeometrico(3).Y, NodoGeometrico(0).Y, EstSW.Y)
		Pianta = PdVGobanDaPianta(New PointF(x, y), LO)
		Return Pianta
	End Function

	''' <summary>
	''' Exact inverse of PdVPiantaDaGoban, with the axes swapped. With NN1=18, plane (-1,-LO) goes
	''' to (0,0), (-1,LO) to (18,0), (1,LO) to (18,18) and (1,-LO) to (0,18); PdVMain and PdVNorma
	''' depend on this pairing.
	''' </summary>
	Private Function PdVGobanDaPianta(ByVal Pianta As PointF, ByVal LO As Double) As PointF
		Dim Goband As PointF

		Goband.X = (LO + Pianta.Y) * NN1 / (2 * LO)
		Goband.Y = (1 + Pianta.X) * NN1 / 2
		Return Goband
	End Function

	''' <summary>
	''' Places a candidate viewpoint at distance r from PV.C along (J, A0), where A0 = |J|*Tan(a)
	''' raises the direction to elevation a. For J=(3,4), a=PI/4 and r=5: n0≈7.07, so the offset is
	''' about (2.12, 2.83, 3.54). The parameter r is the distance, while the copied field r is the
	''' scale. If P1 equals P2, n0 is 0 and X, Y, Z become NaN.
	''' </summary>
	Private Function PdVIpotetico(ByRef PV As Point7D, ByVal a As Double, ByVal r As Double, ByVal P1 As PointF, ByVal P2 As PointF) As Point7D
		Dim J As SizeF = New SizeF(P2.X - P1.X, P2.Y - P1.Y)
		Dim A0 As Double = Sqrt((J.Width ^ 2) + (J.Height ^ 2)) * Tan(a)
		Dim n0 As Double = Sqrt((J.Width ^ 2) + (J.Height ^ 2) + (A0 ^ 2))
		Dim Nuovo As Point7D

		Nuovo.C = PV.C
		Nuovo.r = PV.r
		Nuovo.Skew = PV.Skew
		Nuovo.X = PV.C.X + r * J.Width / n0
		Nuovo.Y = PV.C.Y + r * J.Height / n0
		Nuovo.Z = r * A0 / n0
		Return Nuovo
	End Function

	Private Function PdVMain(ByVal LO As Double) As Point7D
		Dim R As Point7D
		Dim ANormaDaGw(1) As Double
		Dim a As Double = PiQuarti(1)
		Dim AMGoban(1) As Double
		Dim CentroFoto As New PointF(picFoto.Image.Width / 2, picFoto.Image.Height / 2)
		Dim QVGoban(3) As PointF
		Dim c1 As Integer
		Dim INumAng As Integer = 3
		Dim INumNorm As Integer = 1
		Dim PuntoInfinito, PuntoZero As PointF
		Dim RAux As Point7D
		Dim NOrig As Double = 5
		Dim Raggio As Double = NOrig
		Dim CentroGoban As PointF = DuRette(Goban(0, 0), Goban(NN1, 0), Goban(0, NN1), Goban(NN1, NN1))
		Dim CentroGeom As PointF = DuRette(Goban(0, 0), Goban(0, NN1), Goban(NN1, 0), Goban(NN1, NN1))
		Dim CentroNodiA As PointF = DuRette(NodoGeometrico(4), NodoGeometrico(3), NodoGeometrico(1), NodoGeometrico(2))
		Dim CentroNodiB As PointF = DuRette(NodoGeometrico(4), NodoGeometrico(1), NodoGeometrico(3), NodoGeometrico(2))
		Dim CGN As Double = (CentroGoban.X + CentroGeom.X + CentroNodiA.X + CentroNodiB.X) / 4
		Dim CGE As Double = (CentroGoban.Y + CentroGeom.Y + CentroNodiA.Y + CentroNodiB.Y) / 4

		' Skew is the angle of the least-squares line through the four centre estimates about
		' their mean, in (-PI/2, PI/2]; if all four coincide it is Atan2(0,0) = 0.
		RAux.Skew = Atan2((CentroGoban.X - CGN) * (CentroGoban.Y - CGE) + _
					 (CentroGeom.X - CGN) * (CentroGeom.Y - CGE) + _
					 (CentroNodiA.X - CGN) * (CentroNodiA.Y - CGE) + _
					 (CentroNodiB.X - CGN) * (CentroNodiB.Y - CGE), _
					 (CentroGoban.X - CGN) * (CentroGoban.X - CGN) + (CentroGeom.X - CGN) * (CentroGeom.X - CGN) + _
					 (CentroNodiA.X - CGN) * (CentroNodiA.X - CGN) + _
					 (CentroNodiB.X - CGN) * (CentroNodiB.X - CGN))
		' AMGoban(0) is the angle between the photo diagonals, and AMGoban(1) the angle between
		' edges Goban(0,0)–Goban(0,NN1) and Goban(NN1,0)–Goban(NN1,NN1). ANormaDaGw measures the
		' same two angles on each candidate.
		AMGoban(0) = PdVAngolo(Goban(NN1, NN1), Goban(0, 0), Goban(NN1, 0), Goban(0, NN1))
		AMGoban(1) = PdVAngolo(Goban(0, NN1), Goban(0, 0), Goban(NN1, NN1), Goban(NN1, 0))

		RAux.C = PdVPiantaDaGoban(PdVGobanDaFoto(CentroFoto, LO), LO)
		' Scale stays 1 during the search; the real scale is set only after the loop.
		RAux.r = 1
		Dim Direzione As New SizeF(CSng(Math.Sin(RAux.Skew)), CSng(-Math.Cos(RAux.Skew)))
		' Uses the line through the photo centre along Direzione, which is perpendicular to Skew.
		' The plane difference between the two resulting points is the horizontal viewing
		' direction passed to PdVIpotetico.
		PuntoInfinito = PdVPiantaDaGoban(PdVGobanDaFoto(DuRette(CentroFoto, _
																CentroFoto + Direzione, _
																Goban(0, 0), _
																Goban(NN1, 0)), _
												 LO), LO)
		PuntoZero = PdVPiantaDaGoban(PdVGobanDaFoto(DuRette(CentroFoto, _
															CentroFoto + Direzione, _
															Goban(0, NN1), _
															Goban(NN1, NN1)), _
											 LO), LO)
		' Sixteen passes driven by the schedule string: 'A' moves only the angle, 'r' only the
		' distance, '+' both, so each gets ten halving steps. The angle steps are PI/8 down to
		' PI/4096 and the distance steps NOrig/2 down to NOrig/1024. The sign of each mismatch
		' sets the direction, as in a bisection.
		For c1 = 1 To Len("AAArrrAArrAr++++")
			' Rebuilt from the current a and Raggio; the last updates take effect only through the
			' call after the loop.
			RAux = PdVIpotetico(RAux, a, Raggio, PuntoInfinito, PuntoZero)
			' Corners are listed as Goban(0,0), Goban(NN1,0), Goban(NN1,NN1), Goban(0,NN1), so the
			' angles below match AMGoban.
			QVGoban(0) = PdVFotoDaPianta(-1, -LO, 0, RAux)
			QVGoban(1) = PdVFotoDaPianta(-1, LO, 0, RAux)
			QVGoban(2) = PdVFotoDaPianta(1, LO, 0, RAux)
			QVGoban(3) = PdVFotoDaPianta(1, -LO, 0, RAux)
			ANormaDaGw(0) = PdVAngolo(QVGoban(2), QVGoban(0), QVGoban(1), QVGoban(3))
			ANormaDaGw(1) = PdVAngolo(QVGoban(3), QVGoban(0), QVGoban(2), QVGoban(1))
			If Mid("AAArrrAArrAr++++", c1, 1) <> "r" Then
				a += Sign(AMGoban(0) - ANormaDaGw(0)) * PI / (2 ^ INumAng)
				INumAng += 1
			End If
			If Mid("AAArrrAArrAr++++", c1, 1) <> "A" Then
				Raggio += Sign(ANormaDaGw(1) - AMGoban(1)) * NOrig / (2 ^ INumNorm)
				INumNorm += 1
			End If
		Next
		RAux = PdVIpotetico(RAux, a, Raggio, PuntoInfinito, PuntoZero)
		PuntoInfinito = PdVFotoDaPianta(-1, -LO, 0, RAux) : PuntoZero = PdVFotoDaPianta(1, LO, 0, RAux)
		' Photo diagonal over projected diagonal, by Modulo; 600 against 0.75 gives r = 800.
		RAux.r = Modulo(Goban(0, 0), Goban(NN1, NN1)) / Modulo(PuntoInfinito, PuntoZero)
		R = RAux
		Return R
	End Function

	''' <summary>
	''' Largest Modulo between a Goban corner and the projection of its plane corner, using the
	''' pairing of PdVGobanDaPianta.
	''' </summary>
	Private Function PdVNorma(ByRef P As Point7D, ByVal LO As Double) As Double
		Dim R As Double
		Dim PV As PointF

		PV = PdVFotoDaPianta(-1, -LO, 0, P)
		R = Modulo(Goban(0, 0), PV)
		PV = PdVFotoDaPianta(-1, LO, 0, P)
		R = Math.Max(R, Modulo(Goban(NN1, 0), PV))
		PV = PdVFotoDaPianta(1, LO, 0, P)
		R = Math.Max(R, Modulo(Goban(NN1, NN1), PV))
		PV = PdVFotoDaPianta(1, -LO, 0, P)
		R = Math.Max(R, Modulo(Goban(0, NN1), PV))
		Return R
	End Function

	Private Function PdVPiantaDaGoban(ByVal P As PointF, ByVal LO As Double) As PointF
		Dim Pianta As PointF

		' With NN1=18 and LO=1.5, grid (9,9) maps to plane (0,0) and grid (0,0) maps to (-1,-1.5).
		Pianta.X = 2 * P.Y / NN1 - 1
		Pianta.Y = LO * 2 * P.X / NN1 - LO
		Return Pianta
	End Function

	''' <summary>
	''' Perspective projection of G seen from (X, Y, Z) looking at C on the ground. A1 is the
	''' horizontal image coordinate and A2 the vertical one; both are rotated by -Skew and scaled by
	''' r.
	''' </summary>
	Private Function PdVProiezione(ByVal Gx As Double, ByVal Gy As Double, ByVal Gz As Double, ByRef PV As Point7D) As PointF
		Dim D As PointF

		Try
			' The last factor of the denominator is minus the dot product of the view direction (C
			' minus the eye) with G minus the eye. A point at zero depth, or an eye straight above
			' C, gives no finite result.
			Dim A1 As Double = (PV.C.Y * (Gx - PV.X) + Gy * PV.X - Gx * PV.Y + PV.C.X * (-Gy + PV.Y)) * ( _
								 (PV.C.X - PV.X) * PV.X + (PV.C.Y - PV.Y) * PV.Y - PV.Z ^ 2) / ( _
								 Sqrt((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) * ( _
								 (PV.C.X - PV.X) * (-Gx + PV.X) + (PV.C.Y - PV.Y) * (-Gy + PV.Y) + (Gz - PV.Z) * PV.Z))
			Dim A2 As Double = (Gz * ((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) - ((PV.C.X) ^ 2 + (PV.C.Y) ^ 2 + Gx * PV.X - PV.C.X * (Gx + PV.X) + Gy * PV.Y - PV.C.Y * (Gy + PV.Y)) * PV.Z) * ( _
								 (PV.C.X - PV.X) * PV.X + (PV.C.Y - PV.Y) * PV.Y - PV.Z ^ 2) / ( _
								 ((PV.C.X - PV.X) * (-Gx + PV.X) + (PV.C.Y - PV.Y) * (-Gy + PV.Y) + (Gz - PV.Z) * PV.Z) * Sqrt(((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) * ((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2 + PV.Z ^ 2)))
			D.X = PV.r * (Math.Cos(PV.Skew) * A1 + Math.Sin(PV.Skew) * A2)
			D.Y = PV.r * (-Math.Sin(PV.Skew) * A1 + Math.Cos(PV.Skew) * A2)
		Catch exc As Exception
			' If the formulas throw, the point falls back to the image centre once PdVFotoDaPianta
			' shifts it.
			D.X = 0 : D.Y = 0
		End Try
		Return D
	End Function

	''' <summary>
	''' With NN1 = -1, as after ResetGlobale, the loops do not run and the result is True.
	''' </summary>
	Private Function PosizioneVuota(ByVal n As Integer) As Boolean
		Dim i, j As Integer

		For i = 0 To NN1
			For j = 0 To NN1
				If Partita.Stones(i, j, n) <> 0 Then Return False
			Next
		Next
		Return True
	End Function

	''' <summary>
	''' Trial division by odd numbers up to Int(Sqrt(n)). 49 fails at 7; 3 passes with an empty
	''' loop; 1 and even numbers above 2 fail early.
	''' </summary>
	Private Function Primo(ByVal n As Integer) As Boolean
		Dim i As Integer
		Dim LimSup As Integer

		If n = 2 Then Return True
		If n < 2 Or (n And 1) = 0 Then Return False
		LimSup = Int(Sqrt(n))
		For i = 3 To LimSup Step 2
			If n Mod i = 0 Then
				Return False
			End If
		Next
		Return True
	End Function

	Private Sub PuliziaControlli()
		cmdAggiungi.Dispose()
		cmdConferma.Dispose()
		cmdPosizioneNero.Dispose()
		cmdTogli.Dispose()
		fraComandi.Dispose()
		fraFlusso.Dispose()
		fraFoto.Dispose()
		fraInformazioni.Dispose()
		fraPartita.Dispose()
		lblToolTip.Dispose()
		lstMosse.Dispose()
		picIcona.Dispose()
		stsStatus.Dispose()
		tabContenitore.Dispose()
	End Sub

	''' <summary>
	''' True leaves an empty temp folder under HomePath, and False empties and removes it. On Error
	''' Resume Next skips failing steps; Kill deletes only files, so a subfolder makes RmDir fail
	''' silently. HomePath must end with a separator.
	''' </summary>
	Private Sub PuliziaFile(ByVal CreaTemp As Boolean)
		On Error Resume Next
		If Directory.Exists(HomePath & "temp") Then
			If New DirectoryInfo(HomePath & "temp").GetFileSystemInfos.Length Then
				Kill(HomePath & "temp\*")
			End If
			If CreaTemp = False Then
				RmDir(HomePath & "temp")
			End If
		Else
			If CreaTemp = True Then
				MkDir(HomePath & "temp")
			End If
		End If
		On Error GoTo 0
	End Sub

	''' <summary>
	''' Refits line P1–P2 by least squares over set FotoBN pixels within SpLinea of it and returns
	''' the fit extended to the image edges. If the checks below fail, P1 and P2 are returned
	''' unchanged.
	''' </summary>
	Private Function RaffinamentoRegressivo(ByVal P1 As Point, ByVal P2 As Point, ByVal Lato As Integer) As RettaPerDuePunti
		Dim Lunghezza As Integer
		Dim LunghezzaX As Double
		Dim LunghezzaY As Double
		Dim NumSomme As Integer
		Dim R As RettaPerDuePunti
		Dim aa, bb, i, j, k, RPross, SpLinea As Integer
		Dim SX, SXX, SXY, SY As Double
		Dim Intercetta, Pendenza As Double
		Dim SpaziaturaH As Point

		aa = FotoBN.Height - 3
		RPross = 0
		bb = 0
		LunghezzaX = Abs(P2.X - P1.X)
		LunghezzaY = Abs(P2.Y - P1.Y)
		SpaziaturaH = AMRp(NN1 \ 2, Lato)
		' Half-width is an eighth of the DimensionePietra value at AMRp(NN1\2, Lato), with a
		' minimum of 2 pixels.
		SpLinea = Max(DimensionePietra(SpaziaturaH.X, SpaziaturaH.Y, 1) / 8, 2)
		SX = 0
		SXX = 0
		SXY = 0
		SY = 0
		NumSomme = 0
		If Lato >= 0 Then
			'Cerca di risolvere linee mancanti
			'---------------------------------
			k = Max(Numero - 1, 0)
			' Counts empty intersections of the previous position along this side, from both ends;
			' if either count is at most NN1\12, the line is kept.
			For j = 0 To NxN \ 3
				SpaziaturaH = AMRp(j, Lato)
				If Partita.Stones(SpaziaturaH.X, SpaziaturaH.Y, k) = 0 Then bb += 1
				SpaziaturaH = AMRp(NN1 - j, Lato)
				If Partita.Stones(SpaziaturaH.X, SpaziaturaH.Y, k) = 0 Then RPross += 1
			Next j
			If Min(bb, RPross) <= NN1 \ 12 Then
				R.P1 = P1
				R.P2 = P2
				Return R
			End If
		End If
		' Sweeps the longer axis from P1 towards P2, dropping SpLinea pixels at each end and
		' staying 2 pixels inside FotoBN.
		If LunghezzaX > LunghezzaY Then
			Lunghezza = P1.X - P2.X
			For i = Min(Max(P1.X + Sign(Lunghezza) * SpLinea, 2), FotoBN.Width - 3) To _
					Max(Min(P2.X - Sign(Lunghezza) * SpLinea, FotoBN.Width - 3), 2) Step -Sign(Lunghezza)
				' Row of the line at column i by the two-point form; i = P1.X gives P1.Y, and
				' storing into an Integer rounds it.
				j = (i * P1.Y - P2.X * P1.Y - i * P2.Y + P1.X * P2.Y) / Lunghezza
				For k = Max(j - SpLinea, 2) To Min(j + SpLinea, aa)
					' Data is indexed row first, so the row k is regressed on the column i.
					If FotoBN.Data(k, i, 0) <> 0 Then
						SX += i
						SXX += i * i
						SXY += i * k
						SY += k
						NumSomme += 1
					End If
				Next k
			Next i
		Else
			Lunghezza = P1.Y - P2.Y
			For k = Min(Max(P1.Y + Sign(Lunghezza) * SpLinea, 2), aa) To _
					Max(Min(P2.Y - Sign(Lunghezza) * SpLinea, aa), 2) Step -Sign(Lunghezza)
				' Transposed case: the column at row k, with the column regressed on the row.
				i = (P1.Y * P2.X - P1.X * P2.Y + P1.X * k - P2.X * k) / Lunghezza
				For j = Max(i - SpLinea, 2) To Min(i + SpLinea, FotoBN.Width - 3)
					If FotoBN.Data(k, j, 0) <> 0 Then
						SX += k
						SXX += k * k
						SXY += k * j
						SY += j
						NumSomme += 1
					End If
				Next j
			Next k
		End If
		'------------------------------------------------------------------------
		If NumSomme > (Abs(Lunghezza) + 2 * SpLinea + 1) * (2 * SpLinea + 1) \ 7 Then
			' The fit is accepted only if hits exceed a seventh of the band area; Lunghezza 100
			' and SpLinea 3 need more than (107*7)\7 = 107. Intercept and slope use the ordinary
			' least-squares formulas.
			Intercetta = (SY * SXX - SX * SXY) / (NumSomme * SXX - SX * SX)
			Pendenza = (NumSomme * SXY - SX * SY) / (NumSomme * SXX - SX * SX)
			' Spans the full width or height of FileAttuale; the Double values are rounded into
			' the Integer fields.
			If LunghezzaX > LunghezzaY Then
				R.P1.X = 0
				R.P1.Y = Intercetta + Pendenza * R.P1.X
				R.P2.X = FileAttuale.Width - 1
				R.P2.Y = Intercetta + Pendenza * R.P2.X
			Else
				R.P1.Y = 0
				R.P1.X = Intercetta + Pendenza * R.P1.Y
				R.P2.Y = FileAttuale.Height - 1
				R.P2.X = Intercetta + Pendenza * R.P2.Y
			End If
		Else
			R.P1 = P1
			R.P2 = P2
		End If
		Return R
	End Function

	Private Function RegoleImpostate() As Boolean
		' A blank choice beeps, turns the combo red on yellow and focuses it. A valid choice locks
		' the combo until ResetGlobale enables it again.
		If Trim(cboRegole.Text) = "" Then
			Beep()
			lblRegole.Enabled = True
			cboRegole.Enabled = True
			cboRegole.BackColor = Color.Red
			cboRegole.ForeColor = Color.Yellow
			cboRegole.Focus()
			Return False
		Else
			lblRegole.Enabled = False
			cboRegole.Enabled = False
			cboRegole.BackColor = SystemColors.Window
			cboRegole.ForeColor = SystemColors.ControlText
			Return True
		End If
	End Function

	''' <summary>
	''' Sizes the arrays for 1000 positions on a 19x19 grid; Stones gets 0..1000 in its third index.
	''' NxN and NN1 at -1 make loops over 0 To NN1 empty until a size is chosen.
	''' </summary>
	Private Sub ResetGlobale()
		lblHandicap.Enabled = True
		cboHandicap.Enabled = True
		lblRegole.Enabled = True
		cboRegole.BackColor = SystemColors.Window
		cboRegole.ForeColor = SystemColors.ControlText
		cboRegole.Enabled = True
		lblPrimoFile.Enabled = True
		txtPrimoFile.Enabled = True
		txtPrimoFile.BackColor = SystemColors.Window
		txtPrimoFile.ForeColor = SystemColors.ControlText
		lblUltimoFile.Enabled = True
		txtUltimoFile.Enabled = True
		txtUltimoFile.BackColor = SystemColors.Window
		txtUltimoFile.ForeColor = SystemColors.ControlText
		prbWork.Visible = False
		Text = "PhotoKifu by John Doe & Jane Roe"
		lblStatus.Text = D("Data entry.", -1)
		lstMosse.Rows.Clear()
		Numero = 0
		Numero1 = 0
		Numero2 = 0
		NxN = -1
		NN1 = -1
		Hoshi = ""
		HandicapSGF = ""
		BiancheSGF = ""
		FileAttuale = Nothing
		Partita.Ins = New Point(999, 9) {}
		Partita.NomeFile = New String(999) {}
		Partita.Precedenti = New Integer(999) {}
		Partita.Quante = New Integer(999) {}
		Partita.Stones = New Integer(18, 18, 1000) {}
		Partita.Vertici = New Point(1, 1, 999) {}
		PdV7D = Nothing
		For i As Integer = 0 To 18
			For j As Integer = 0 To 18
				Goban(i, j) = New Point(0, 0)
				SG(i, j) = New Size(0, 0)
			Next j
			For j As Integer = 0 To 3
				SpaziHT(i, j) = 0
			Next j
		Next i
		' Row 19 lies outside the 0..18 loop.
		SpaziHT(19, 0) = 0
		SpaziaturaHT = False
		lblToolTip.Tag = ""
		Anomalia = False
		Manuale = False
		EvitareAMR = False
		' 2014.03.01 - Azzera informazioni del comando cmdAggiungi
		tipInfo.SetToolTip(cmdAggiungi, D("Loading SGF file", -1))
		' FINE
		cmdElabora.ImageKey = "cmdPlay.png"
		cmdArresta.Enabled = False
		Semaforo = 1
		' Calls the handler directly so controls that depend on txtPrimoFile refresh.
		txtPrimoFile_TextChanged(Me, EventArgs.Empty)
		Status = "Start"
	End Sub

	''' <summary>
	''' Moves the corner chosen by VerticeVicino(P) to P only if P lies strictly on the old corner's
	''' side of three lines: opposite corner to each neighbour, and neighbour to neighbour.
	''' </summary>
	Private Sub Ricalibra(ByVal P As Point)
		Dim A As Integer = VerticeVicino(P)
		Dim V, X(2), Y(2) As Integer
		' Index A maps to 0 (0,0), 1 (NN1,0), 2 (NN1,NN1), 3 (0,NN1), going round the board. (A+2)
		' And 3 is the opposite corner, and A±1 are the neighbours.
		Dim SgoV As Point = Goban(NN1 * ((A + 1) \ 2 And 1), NN1 * (A \ 2))
		Dim Cd(2), Cp(2), Ci(2), Cs(2) As Integer

		V = (A + 2) And 3
		X(0) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).X
		Y(0) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).Y
		V = (A + 1) And 3
		X(1) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).X
		Y(1) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).Y
		' Sign of the cross product gives the side of the line X(0),Y(0)→X(1),Y(1). For A=1 the
		' lines run from Goban(0,NN1) to Goban(NN1,NN1), from Goban(0,NN1) to Goban(0,0), and from
		' Goban(NN1,NN1) to Goban(0,0).
		Cp(0) = Sign((Y(1) - Y(0)) * (P.X - X(0)) - (P.Y - Y(0)) * (X(1) - X(0)))
		Ci(0) = Sign((Y(1) - Y(0)) * (SgoV.X - X(0)) - (SgoV.Y - Y(0)) * (X(1) - X(0)))
		V = (A + 3) And 3
		X(1) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).X
		Y(1) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).Y
		Cd(0) = Sign((Y(1) - Y(0)) * (P.X - X(0)) - (P.Y - Y(0)) * (X(1) - X(0)))
		Cs(0) = Sign((Y(1) - Y(0)) * (SgoV.X - X(0)) - (SgoV.Y - Y(0)) * (X(1) - X(0)))
		V = (A + 1) And 3
		X(0) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).X
		Y(0) = Goban(NN1 * ((V + 1) \ 2 And 1), NN1 * (V \ 2)).Y
		Cd(1) = Sign((Y(1) - Y(0)) * (P.X - X(0)) - (P.Y - Y(0)) * (X(1) - X(0)))
		Cs(1) = Sign((Y(1) - Y(0)) * (SgoV.X - X(0)) - (SgoV.Y - Y(0)) * (X(1) - X(0)))
		' Non-zero signs reject a P lying exactly on any of the three lines.
		If Cp(0) = Ci(0) And Cd(0) = Cs(0) And Cd(1) = Cs(1) And Cp(0) <> 0 And Cd(0) <> 0 And Cd(1) <> 0 Then
			Goban(NN1 * ((A + 1) \ 2 And 1), NN1 * (A \ 2)) = Point.Round(P)
			CalcolaGriglia(False)
			H2Raffinamento(False)
			DisegnaGrigliaCalibrazione(True, True)
		End If
	End Sub

End Class
