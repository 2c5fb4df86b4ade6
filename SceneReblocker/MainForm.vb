' Loads a scene .flm file, collects a planar position for each placeable section, applies a
' user-chosen flip, rotation and shift to those positions, and saves the result under a new name.
' Opening a file runs FindTE and then PrepData, which fills gPoints in section order and reports
' counts and coordinate bounds. btnGo_Click transforms a copy of gPoints, walks the sections again
' in the same order, and hands each section its points through the Calc* methods. Points are
' matched to sections only by their position in the list, so both walks must take the same number
' of points from each kind of section. Z values never pass through the matrix: they are shifted or
' replaced from numZ, and stored rotation angles get numRot added in radians.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports FlmReader
Imports System.IO
Imports System.Text.RegularExpressions

Public Class MainForm
#Region "Variables"
	''' <summary>
	''' Folder of the last file opened or saved, offered as the start folder of the dialogs.
	''' </summary>
	Dim LastDirUsed As String
	Dim flmFile As New FlmReaderCore
	Dim fileIsOpen As Boolean = False
	''' <summary>
	''' Holds the section named TextElements. Extras and FX sections store integer indexes into its
	''' elements, and SetFxXYZ rewrites its strings.
	''' </summary>
	Dim TE As New Section

	''' <summary>
	''' PrepData appends points here in section order: one each for Type0, Animation, Branch, Type4,
	''' Prop and Actor, five for MotionPath, two for Camera, and one or two for FX. btnGo_Click
	''' depends on exactly this order and count.
	''' </summary>
	Private gPoints As New List(Of System.Drawing.PointF)
	' The FX coordinate triple that GetFxXYZ reads and SetFxXYZ replaces.
	Private Const FxPattern As String = "(?<!,\snormal\s*)(?:v3\()(?<X>-*\d+),\s?(?<Y>-*\d+),\s?(?<Z>-*\d+)"
#End Region


	''' <summary>
	''' Three scene coordinates, read from or written to consecutive section elements.
	''' </summary>
	Public Structure Pos3D
		Public X As Single
		Public Y As Single
		Public Z As Single
	End Structure

#Region "Scene File selection Events"
	'handles selection of a scene file
	Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
		With dlgOpenFile
			.Title = "Select a Scene File to Open"
			If (txtSceneIn.Text = "") Then
				.InitialDirectory = txtSceneIn.Text
			Else
				.InitialDirectory = LastDirUsed
			End If
			.Filter = ".flm Files (*.flm)|*.flm|All files|*.*"
		End With

		If dlgOpenFile.ShowDialog() = DialogResult.OK Then
			' A new reader is made for each open, so no sections from an earlier file remain.
			flmFile = New FlmReaderCore
			Try
				If flmFile.Read(dlgOpenFile.FileName) Then
					fileIsOpen = True

					'setup for next time
					LastDirUsed = Path.GetDirectoryName(dlgOpenFile.FileName)
					'update data form with result
					txtSceneIn.Text = Path.GetFileName(dlgOpenFile.FileName)
					' FindTE runs first because PrepData looks up Extras and FX names in TE.
					' gPoints is cleared next because PrepData only appends to it.
					Call FindTE()
					gPoints.Clear()
					Call PrepData()
					btnGo.Enabled = True
					lblStatus.Text = "File Loaded. " & flmFile.Count & " Sections Read.  Ready to Re-Block."
				Else
					MsgBox("File Open failed. " _
							& vbNewLine & Path.GetFileName(dlgOpenFile.FileName) _
						& " may not be a valid LH flm File.")
				End If
			Catch ex As Exception
				MsgBox("Cannot open file " _
							& Path.GetFileName(dlgOpenFile.FileName) _
							& ":" & vbNewLine & Err.Description)
			End Try
		End If


	End Sub

	Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		btnGo.Enabled = False
		rbZOffset.Checked = True
	End Sub

	''' <summary>
	''' Scans section indexes upward from 1 and stops at the first section named TextElements,
	''' leaving that section in TE.
	''' </summary>
	Private Sub FindTE()
		Dim index As Integer
		'Find the TextElement Section and make a copy of it
		Do
			index += 1
			TE = flmFile.SectionItem(index)
		Loop Until TE.Name = "TextElements"
	End Sub

	''' <summary>
	''' Makes one pass over all sections. It counts each kind, adds their positions to gPoints and
	''' to the running bounds, and then writes the summary text and sets the range of the
	''' rotation-centre controls.
	''' </summary>
	Private Sub PrepData()
		txtDetails.Clear()
		Dim iT8, iAnim, iMP, iBranch, iCamera, iFX, iProp, iT0, iActor, iT4 As Integer
		Dim CurrSect As Section
		Dim i As Integer
		Dim SectName As String
		Dim sTmp As String
		' The bounds start at zero, and FindMin and FindMax only move them outward, so the
		' reported range always contains zero. For example, with X values 5 and 12, Min X stays 0
		' and Max X becomes 12.
		Dim hMaxX, hMaxY, hMaxZ As Single
		Dim hMinX, hMinY, hMinZ As Single
		sTmp = ""

		With flmFile
			For i = 0 To .Count - 1
				CurrSect = .SectionItem(i)
				SectName = flmFile.SectionItem(i).Name
				Select Case SectName
					Case "MainHeader"
						' An element 1 equal to 18 selects the first label; any other value
						' selects the second.
						If CInt(CurrSect.ElementItem(1).Value) = 18 Then
							sTmp = sTmp & "Original TM Scene" & vbNewLine
						Else
							sTmp = sTmp & "Stunts & Effects Scene" & vbNewLine
						End If
						sTmp = sTmp & flmFile.Count & " Sections" & vbNewLine
						sTmp = sTmp & vbNewLine
					Case "Extras"
						Dim ExtraIndex As Integer
						Dim ExtraName As String
						sTmp = sTmp & "Extras (" & CurrSect.Count & ")" & vbNewLine
						For ExtraIndex = 0 To CurrSect.Count - 1
							' Each Extras element holds an index into TE. The name stored there is
							' padded with null characters, which the next line trims.
							ExtraName = TE.ElementItem(CurrSect.ElementItem(ExtraIndex).Value).Value
							ExtraName = ExtraName.Trim(Microsoft.VisualBasic.vbNullChar)
							sTmp = sTmp & vbTab & ExtraName & vbNewLine
						Next
						sTmp = sTmp & vbNewLine
					Case "Type0"
						Dim tmpPos As Pos3D
						tmpPos = GetXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iT0 += 1
					Case "Animation"
						Dim tmpPos As Pos3D
						tmpPos = GetXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iAnim += 1
					Case "MotionPath"
						Dim tmpPos As Pos3D()
						Dim iExtra As Integer
						' A MotionPath gives five points: the first from elements 4-6, then four
						' more from elements 18-29. All five are added to the bounds.
						tmpPos = GetMoPathXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos(0))
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos(0))
						gPoints.Add(New System.Drawing.PointF(tmpPos(0).X, tmpPos(0).Y))
						For iExtra = 1 To 4
							FindMin(hMinX, hMinY, hMinZ, tmpPos(iExtra))
							FindMax(hMaxX, hMaxY, hMaxZ, tmpPos(iExtra))
							gPoints.Add(New System.Drawing.PointF(tmpPos(iExtra).X, tmpPos(iExtra).Y))
						Next

						iMP += 1
					Case "Branch"
						Dim tmpPos As Pos3D
						tmpPos = GetXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iBranch += 1
					Case "Type4"
						Dim tmpPos As Pos3D
						tmpPos = GetXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iT4 += 1
					Case "Prop"
						Dim tmpPos As Pos3D
						tmpPos = GetPropXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iProp += 1
					Case "Actor"
						Dim tmpPos As Pos3D
						' For actor types of 64 or less, GetActorXYZ returns an all-zero Pos3D. A
						' point at 0,0 is still added and counted in the bounds, which keeps one
						' point per Actor for btnGo_Click.
						tmpPos = GetActorXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						iActor += 1
					Case "Camera"
						Dim tmpPos As Pos3D()
						' Camera points are added to gPoints but are not counted in the bounds.
						tmpPos = GetCameraXYZ(CurrSect)
						gPoints.Add(New System.Drawing.PointF(tmpPos(0).X, tmpPos(0).Y))
						gPoints.Add(New System.Drawing.PointF(tmpPos(1).X, tmpPos(1).Y))
						iCamera += 1
					Case "Type8"
						' Type8 is only counted; it gives no point, and btnGo_Click skips it.
						iT8 += 1
					Case "FX"
						Dim tmpPos As Pos3D
						Dim TEindex As Integer
						Dim tmpFx As String
						tmpPos = GetXYZ(CurrSect)
						FindMin(hMinX, hMinY, hMinZ, tmpPos)
						FindMax(hMaxX, hMaxY, hMaxZ, tmpPos)
						gPoints.Add(New System.Drawing.PointF(tmpPos.X, tmpPos.Y))
						' Element 23 is a TE index, or -1 when the FX has no string. Only strings
						' matching FxPattern add a second point.
						If CurrSect.ElementItem(23).Value <> -1 Then
							TEindex = CurrSect.ElementItem(23).Value
							tmpFx = TE.ElementItem(TEindex).Value
							tmpFx = tmpFx.Trim(Microsoft.VisualBasic.vbNullChar)
							If Regex.IsMatch(tmpFx, FxPattern) Then
								Dim tmpPosFx As Pos3D
								tmpPosFx = GetFxXYZ(tmpFx)
								FindMin(hMinX, hMinY, hMinZ, tmpPosFx)
								FindMax(hMaxX, hMaxY, hMaxZ, tmpPosFx)
								gPoints.Add(New System.Drawing.PointF(tmpPosFx.X, tmpPosFx.Y))
							End If
						End If
						iFX += 1
					Case Else

				End Select
			Next
		End With

		sTmp = sTmp & "Type0 (" & iT0 & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Animations (" & iAnim & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "MotionPaths (" & iMP & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Branches (" & iBranch & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Type4 (" & iT4 & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Props (" & iProp & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Actors (" & iActor & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "Cameras (" & iCamera & ")" & vbNewLine & vbNewLine
		sTmp = sTmp & "FX (" & iFX & ")" & vbNewLine & vbNewLine

		sTmp = sTmp & "Min X: " & hMinX & vbNewLine
		sTmp = sTmp & "Max X: " & hMaxX & vbNewLine & vbNewLine
		sTmp = sTmp & "Min Y: " & hMinY & vbNewLine
		sTmp = sTmp & "Max Y: " & hMaxY & vbNewLine & vbNewLine
		sTmp = sTmp & "Min Z: " & hMinZ & vbNewLine
		sTmp = sTmp & "Max Z: " & hMaxZ & vbNewLine & vbNewLine

		' Limits the rotation-centre controls to the X and Y bounds found above.
		With numCtrX
			.Minimum = hMinX
			.Maximum = hMaxX
		End With
		With numCtrY
			.Minimum = hMinY
			.Maximum = hMaxY
		End With

		txtDetails.Text = sTmp
	End Sub

	''' <summary>
	''' Lowers each running minimum to the matching coordinate of p when that coordinate is smaller.
	''' Z is tracked only for the report.
	''' </summary>
	Private Sub FindMin(ByRef MinX As Single, ByRef MinY As Single, ByRef MinZ As Single, ByVal p As Pos3D)
		MinX = IIf(p.X < MinX, p.X, MinX)
		MinY = IIf(p.Y < MinY, p.Y, MinY)
		MinZ = IIf(p.Z < MinZ, p.Z, MinZ)
	End Sub

	Private Sub FindMax(ByRef MaxX As Single, ByRef MaxY As Single, ByRef MaxZ As Single, ByVal p As Pos3D)
		MaxX = IIf(p.X > MaxX, p.X, MaxX)
		MaxY = IIf(p.Y > MaxY, p.Y, MaxY)
		MaxZ = IIf(p.Z > MaxZ, p.Z, MaxZ)
	End Sub
#End Region

	''' <summary>
	''' Builds one matrix from the form's settings and applies it to a copy of the collected points.
	''' It then writes the moved points back into each section, and finally offers to save the file.
	''' </summary>
	Private Sub btnGo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGo.Click
		Dim CurrSect As Section
		Dim iPt0 As Integer
		Dim i As Integer
		' Matrix methods default to MatrixOrder.Prepend, so the step added last acts first on each
		' point. Points are therefore shifted by numX and numY, then rotated numRot degrees about
		' numCtrX and numCtrY, then flipped about the origin. Checking both flips gives the same
		' result as a 180 degree turn about the origin.
		Dim catMatrix As New Drawing2D.Matrix

		If (chkFlipX.Checked = True) Then catMatrix.Scale(-1.0, 1.0)
		If (chkFlipY.Checked = True) Then catMatrix.Scale(1.0, -1.0)
		If (numRot.Value <> 0) Then catMatrix.RotateAt(Convert.ToSingle(numRot.Value), New System.Drawing.PointF(Convert.ToSingle(numCtrX.Value), Convert.ToSingle(numCtrY.Value)))
		catMatrix.Translate(Convert.ToSingle(numX.Value), Convert.ToSingle(numY.Value))
		' TransformPoints overwrites this copy in place. gPoints itself stays unchanged.
		Dim dPoints As System.Drawing.PointF() = gPoints.ToArray
		catMatrix.TransformPoints(dPoints)

		Dim SectName As String

		' iPt0 walks dPoints in the order PrepData filled gPoints. Each case must advance it by
		' the number of points PrepData added for that kind of section.
		iPt0 = 0
		With flmFile
			For i = 0 To .Count - 1
				'loop through each section and call the appropriate function 
				CurrSect = .SectionItem(i)
				SectName = flmFile.SectionItem(i).Name
				Select Case SectName
					Case "Type0"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "Animation"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "MotionPath"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
						' mPoints has five slots, but only slots 0 to 3 are filled, with the four
						' extra path points. The path's first point went to CalcOffset above.
						Dim mPoints(4) As System.Drawing.PointF
						Dim iLoop As Integer
						For iLoop = 0 To 3
							mPoints(iLoop) = dPoints(iLoop + iPt0)
						Next
						CalcMoPathOffset(CurrSect, mPoints)
						iPt0 += 4
					Case "Branch"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "Type4"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "Prop"
						CalcPropOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "Actor"
						CalcActorOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
					Case "Camera"
						Dim cPoints(2) As System.Drawing.PointF
						Dim iLoop As Integer
						For iLoop = 0 To 1
							cPoints(iLoop) = dPoints(iLoop + iPt0)
						Next
						' A Camera takes two points, which are stored at elements 19-20 and 22-23.
						CalcCamOffset(CurrSect, cPoints)
						iPt0 += 2
					Case "FX"
						CalcOffset(CurrSect, dPoints(iPt0))
						iPt0 += 1
						Dim TEindex As Integer
						Dim tmpFx As String
						' Element 23 again: -1 means the FX has no string, so PrepData added no
						' second point for it.
						TEindex = CurrSect.ElementItem(23).Value
						If TEindex <> -1 Then
							tmpFx = TE.ElementItem(TEindex).Value
							tmpFx = tmpFx.Trim(Microsoft.VisualBasic.vbNullChar)
							' This is the same FxPattern test PrepData used to decide whether it added
							' the FX's second point. Here the point is consumed only when that
							' test passes.
							If Regex.IsMatch(tmpFx, FxPattern) Then
								SetFxXYZ(TE, TEindex, dPoints(iPt0))
								iPt0 += 1
							End If
						End If
					Case Else

				End Select
			Next
		End With

		'save file
		Try
			With dlgSaveFile
				.Title = "Save File As"
				.InitialDirectory = LastDirUsed
				.Filter = ".flm Files (*.flm)|*.flm|All files|*.*"
				.DefaultExt = ".flm"
				' flmFile.FileName is the name that was read in, so the save dialog suggests it
				' without its extension.
				.FileName = Path.GetFileNameWithoutExtension(flmFile.FileName)
			End With
			If dlgSaveFile.ShowDialog() = DialogResult.OK Then
				flmFile.FileName = dlgSaveFile.FileName
				' RecalcTEO runs after SetFxXYZ has rewritten the TE strings and before Write.
				flmFile.RecalcTEO()
				flmFile.Write(dlgSaveFile.FileName)
				'setup for next time
				LastDirUsed = Path.GetDirectoryName(dlgSaveFile.FileName)
			End If
			' These resets run whether or not the save dialog was confirmed, so a file must be
			' opened again before btnGo can be used.
			btnGo.Enabled = False
			flmFile = Nothing
			txtDetails.Text = "(no file loaded.)"
			lblStatus.Text = "Ready."
		Catch ex As Exception
			MsgBox("Cannot save file " _
						& Path.GetFileName(dlgSaveFile.FileName) _
						& ":" & vbNewLine & Err.Description)
		End Try

	End Sub

	'GETXYZ
	Private Function GetXYZ(ByVal CurrSect As Section) As Pos3D
		' The common position lies at elements 4, 5 and 6. CalcOffset writes the same elements,
		' with the rotation at element 7.
		Dim p As Pos3D

		'PointC0
		p.X = CurrSect.ElementItem(4).Value
		p.Y = CurrSect.ElementItem(5).Value
		p.Z = CurrSect.ElementItem(6).Value

		Return p
	End Function

	'SETXYZ
	Private Sub setXYZ(ByRef CurrSect As Section, ByVal p As Pos3D)
		CurrSect.ElementItem(4).Value = p.X
		CurrSect.ElementItem(5).Value = p.Y
		CurrSect.ElementItem(6).Value = p.Z
	End Sub

	''' <summary>
	''' Props keep their position at elements 10-12 and their rotation at element 15, which
	''' CalcPropOffset updates.
	''' </summary>
	Private Function GetPropXYZ(ByVal CurrSect As Section) As Pos3D
		Dim p As Pos3D

		'PointC0
		p.X = CurrSect.ElementItem(10).Value
		p.Y = CurrSect.ElementItem(11).Value
		p.Z = CurrSect.ElementItem(12).Value

		Return p
	End Function

	Private Sub setPropXYZ(ByRef CurrSect As Section, ByVal p As Pos3D)
		CurrSect.ElementItem(10).Value = p.X
		CurrSect.ElementItem(11).Value = p.Y
		CurrSect.ElementItem(12).Value = p.Z
	End Sub

	'special cases
	Private Function GetMoPathXYZ(ByVal CurrSect As Section) As Pos3D()
		Dim i As Integer
		Dim p(5) As Pos3D

		'first point always item 4
		p(0).X = CurrSect.ElementItem(4).Value
		p(0).Y = CurrSect.ElementItem(5).Value
		p(0).Z = CurrSect.ElementItem(6).Value
		'then 4 more points incremnting by 3
		'X=18-20, 21-23, etc.
		i = 1
		' index takes the values 18, 21, 24 and 27, so p(1) to p(4) come from elements 18-20,
		' 21-23, 24-26 and 27-29. p(5) stays zero, and PrepData never reads it.
		For index = 18 To 27 Step 3
			p(i).X = CurrSect.ElementItem(index).Value
			p(i).Y = CurrSect.ElementItem(index + 1).Value
			p(i).Z = CurrSect.ElementItem(index + 2).Value
			i += 1
		Next

		Return p
	End Function

	Private Sub SetMoPathXYZ(ByRef CurrSect As Section, ByVal p() As Pos3D)
		'first point always item 4
		CurrSect.ElementItem(4).Value = p(0).X
		CurrSect.ElementItem(5).Value = p(0).Y
		CurrSect.ElementItem(6).Value = p(0).Z
		'then 4 more points incremnting by 3
		'X=18-20, 21-23, etc.
		Dim i As Integer
		i = 1
		For index = 18 To 27 Step 3
			CurrSect.ElementItem(index).Value = p(i).X
			CurrSect.ElementItem(index + 1).Value = p(i).Y
			CurrSect.ElementItem(index + 2).Value = p(i).Z
			i += 1
		Next

	End Sub

	''' <summary>
	''' Returns a position from elements 22-24 only for actor types above 64. Otherwise the function
	''' ends without a Return and gives a default Pos3D of zeros.
	''' </summary>
	Private Function GetActorXYZ(ByVal CurrSect As Section) As Pos3D
		Dim p As Pos3D

		If (CurrSect.ElementItem(1).Value) > 64 Then
			'ActorCenter
			p.X = CurrSect.ElementItem(22).Value
			p.Y = CurrSect.ElementItem(23).Value
			p.Z = CurrSect.ElementItem(24).Value

			Return p
		End If
	End Function

	Private Sub SetActorXYZ(ByRef CurrSect As Section, ByVal p As Pos3D)
		If (CurrSect.ElementItem(1).Value) > 64 Then
			p.X = CurrSect.ElementItem(22).Value
			p.Y = CurrSect.ElementItem(23).Value
			p.Z = CurrSect.ElementItem(24).Value
		End If
	End Sub

	''' <summary>
	''' Reads two points, from elements 19-21 and 22-24; p(2) is left unset.
	''' </summary>
	Private Function GetCameraXYZ(ByVal CurrSect As Section) As Pos3D()
		Dim p(2) As Pos3D
		With CurrSect
			p(0).X = .ElementItem(19).Value
			p(0).Y = .ElementItem(20).Value
			p(0).Z = .ElementItem(21).Value
			p(1).X = .ElementItem(22).Value
			p(1).Y = .ElementItem(23).Value
			p(1).Z = .ElementItem(24).Value
		End With
		Return p
	End Function

	Private Sub SetCamXYZ(ByRef CurrSect As Section, ByVal p() As Pos3D)
		With CurrSect
			.ElementItem(19).Value = p(0).X
			.ElementItem(20).Value = p(0).Y
			.ElementItem(21).Value = p(0).Z
			.ElementItem(22).Value = p(1).X
			.ElementItem(23).Value = p(1).Y
			.ElementItem(24).Value = p(1).Z
		End With
	End Sub

	''' <summary>
	''' Regex.Split places each match's captured groups right after the text before that match. With
	''' ExplicitCapture only X, Y and Z capture, numbered 1 to 3, so the array is [before, X, Y, Z,
	''' after, ...] and the group numbers index it directly. Without a match the array has only one
	''' entry, which is why callers test FxPattern first. Stored values are in thousandths, so
	''' v3(1500,-2000,300) gives 1.5, -2 and 0.3.
	''' </summary>
	Private Function GetFxXYZ(fxString As String) As Pos3D
		Dim FxRegex As New Regex(FxPattern, RegexOptions.ExplicitCapture)
		Dim FxStringArr As String()

		FxStringArr = FxRegex.Split(fxString)
		Dim FxCoord As Pos3D
		FxCoord.X = CSng(FxStringArr(FxRegex.GroupNumberFromName("X"))) / 1000.0F
		FxCoord.Y = CSng(FxStringArr(FxRegex.GroupNumberFromName("Y"))) / 1000.0F
		FxCoord.Z = CSng(FxStringArr(FxRegex.GroupNumberFromName("Z"))) / 1000.0F
		Return FxCoord
	End Function

	''' <summary>
	''' Keeps the old FX Z, adjusted by numZ, and takes X and Y from the transformed point. It then
	''' scales all three back to thousandths: converting to Int32 rounds the value, so an X of 2.5
	''' becomes 2500.
	''' </summary>
	Private Sub SetFxXYZ(ByRef TE As Section, ByVal Index As Integer, ByVal p As PointF)
		Dim FxString As String = TE.ElementItem(Index).Value
		Dim FxStringArr As String()
		Dim FxCoord As Pos3D = GetFxXYZ(FxString)

		Dim FxZ As Single = FxCoord.Z
		If rbZOffset.Checked = True Then
			FxZ += numZ.Value
		Else
			FxZ = numZ.Value
		End If
		Dim newX As Int32 = p.X * 1000
		Dim newY As Int32 = p.Y * 1000
		Dim newZ As Int32 = FxZ * 1000


		Dim FxRegex As New Regex(FxPattern, RegexOptions.ExplicitCapture)
		' A count of 2 splits at the first match only, which is the same triple that GetFxXYZ
		' read.
		FxStringArr = FxRegex.Split(FxString, 2)
		' Index 4 is the text after the first match, up to the end. The new integers replace the
		' old triple in place.
		Dim newFx As String = FxStringArr(0) & "v3(" & newX & "," & newY & "," & newZ & FxStringArr(4)
		TE.ElementItem(Index).Value = newFx
	End Sub

	''' <summary>
	''' X and Y come from the two transformed points. Both Z values, at elements 21 and 24, always
	''' have numZ added, whichever radio button is selected, and no rotation element is changed.
	''' </summary>
	Private Sub CalcCamOffset(ByRef CurrSect As Section, ByVal p() As System.Drawing.PointF)
		Dim CamZ1 As Single = CurrSect.ElementItem(21).Value
		Dim CamZ2 As Single = CurrSect.ElementItem(24).Value
		CamZ1 += numZ.Value
		CamZ2 += numZ.Value
		'PointC0
		CurrSect.ElementItem(19).Value = p(0).X
		CurrSect.ElementItem(20).Value = p(0).Y
		CurrSect.ElementItem(21).Value = CamZ1
		CurrSect.ElementItem(22).Value = p(1).X
		CurrSect.ElementItem(23).Value = p(1).Y
		CurrSect.ElementItem(24).Value = CamZ2
	End Sub

	''' <summary>
	''' Like CalcOffset, but for the prop layout: position at elements 10-12 and rotation at element
	''' 15.
	''' </summary>
	Private Sub CalcPropOffset(ByRef CurrSect As Section, ByVal p As System.Drawing.PointF)
		Dim PropZoff As Single = CurrSect.ElementItem(12).Value
		Dim RotOff As Single = CurrSect.ElementItem(15).Value
		If rbZOffset.Checked = True Then
			PropZoff += numZ.Value
		Else
			PropZoff = numZ.Value
		End If

		' numRot is in degrees for the matrix but is added here in radians: 90 adds about 1.5708
		' to element 15.
		RotOff = RotOff + numRot.Value * Math.PI / 180
		'PointC0
		CurrSect.ElementItem(10).Value = p.X
		CurrSect.ElementItem(11).Value = p.Y
		CurrSect.ElementItem(12).Value = PropZoff
		CurrSect.ElementItem(15).Value = RotOff
	End Sub

	Private Sub CalcActorOffset(ByRef CurrSect As Section, ByVal p As System.Drawing.PointF)
		' No actor info is taken from an actor type of 64 or less, the same types GetActorXYZ
		' reads nothing from, and above 64 it comes from 22-24, not 4-6.

		If (CurrSect.ElementItem(1).Value) <= 64 Then Exit Sub

		Dim ActorZoff As Single = CurrSect.ElementItem(24).Value
		Dim RotOff As Single = CurrSect.ElementItem(25).Value
		If rbZOffset.Checked = True Then
			ActorZoff += numZ.Value
		Else
			ActorZoff = numZ.Value
		End If

		RotOff = RotOff + numRot.Value * Math.PI / 180
		'ActorCenter
		CurrSect.ElementItem(22).Value = p.X
		CurrSect.ElementItem(23).Value = p.Y
		CurrSect.ElementItem(24).Value = ActorZoff
		CurrSect.ElementItem(25).Value = RotOff
	End Sub

	''' <summary>
	''' Used for Type0, Animation, Branch, Type4, FX and the first MotionPath point. With rbZOffset
	''' checked, a Z of 2 and a numZ of 3 give 5; otherwise Z becomes 3.
	''' </summary>
	Private Sub CalcOffset(ByRef CurrSect As Section, ByVal p As System.Drawing.PointF)
		Dim Zoff As Single = CurrSect.ElementItem(6).Value
		Dim RotOff As Single = CurrSect.ElementItem(7).Value

		If rbZOffset.Checked = True Then
			Zoff += numZ.Value
		Else
			Zoff = numZ.Value
		End If

		RotOff = RotOff + numRot.Value * Math.PI / 180
		'PointC0
		CurrSect.ElementItem(4).Value = p.X
		CurrSect.ElementItem(5).Value = p.Y
		CurrSect.ElementItem(6).Value = Zoff
		CurrSect.ElementItem(7).Value = RotOff
	End Sub

	''' <summary>
	''' p(0) to p(3) go to elements 18-19, 21-22, 24-25 and 27-28. Each Z, at Index+2, is offset or
	''' replaced just as in CalcOffset, and no rotation is written for these points.
	''' </summary>
	Private Sub CalcMoPathOffset(ByRef CurrSect As Section, ByVal p() As System.Drawing.PointF)
		Dim i As Integer
		Dim MoZOff As Single


		i = 0
		For Index = 18 To 27 Step 3
			MoZOff = CurrSect.ElementItem(Index + 2).Value

			If rbZOffset.Checked = True Then
				MoZOff += numZ.Value
			Else
				MoZOff = numZ.Value
			End If

			CurrSect.ElementItem(Index).Value = p(i).X
			CurrSect.ElementItem(Index + 1).Value = p(i).Y
			CurrSect.ElementItem(Index + 2).Value = MoZOff
			i += 1
		Next
	End Sub

End Class
