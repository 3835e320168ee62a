Partial Module MOD_RCsolver_Calculations

	Partial Public Class RCsolver

		'--------------------------------
		'--------------------------------
		Public Function Return_mmy_col(ByRef MyCE As ConcreteSection, ByRef MedY As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String, ByRef Show_Equations As Boolean,
		ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

			' Normalises the design moment about y by the section size and concrete strength. Abs
			' drops the sign of the moment. The result is the my coordinate that Calc_As_col_req
			' passes to Return_Graph_Omega.
			Dim TEMPrtrn As Double

			' Type 4 is circular, and Calc_As_col_req passes h as half the diameter, so h^3 is the
			' radius cubed. For H = 0.5, h = 0.25, fcd = 20000, M = 100 and unit factors of 1, the
			' divisor is 2·π·0.015625·20000 ≈ 1963.5 and my ≈ 0.051.
			If MyCE.Type = 4 Then
				' BILOFO
				TEMPrtrn = Math.Abs(MedY * myi.ConvLD) / (2 * Math.PI * h ^ 3 * fcd * MyI.ConvFY)

				' tempS is ByRef and accumulates across the whole column calculation, so each
				' ratio adds its lines in the order the caller runs them.
				tempS += "Normalized bending moment my:" & vbCrLf
				tempS += "my = ΜEd,y / (r^2 * d * PI* fcd)= " & Math.Round(TEMPrtrn, 3) & vbCrLf
			Else
				' My divides by b²h and Mz by bh². For example, b = 0.3, h = 0.5, fcd = 20000 and
				' M = 150 give 150 / 900 = 0.167 for my.
				TEMPrtrn = Math.Abs(MedY * myi.ConvLD) / (b ^ 2 * h * fcd * MyI.ConvFY)

				' Rounding to 3 places affects only the logged text; the unrounded TEMPrtrn is
				' returned for the chart lookup.
				tempS += "Normalized bending moment my:" & vbCrLf
				tempS += "my = ΜEd,y / (b^2 * h * fcd)= " & Math.Round(TEMPrtrn, 3) & vbCrLf

				' Only the rectangular branch adds equation rows.
				If Show_Equations = True Then
					' The row markup uses x for plain text, s for subscripts, e for superscripts,
					' and f with n and d for a fraction, the same scheme as the other rows built
					' in this class.
					MyXML.MyRow.Add("<row><c><x v='" & lstr(201) & "my:'/></c></row>")
					Dim objtrans
					objtrans = "<row><c><x v=' m'/><s v='y'/><x v=' = '/></c><f v='0'><n><x v='M'/><s v='Ed,y'/></n><d><x v='b'/><e v='2'/><x v=' · h · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(TEMPrtrn, 3) & "'/></c></row>"

					MyXML.MyRow.Add(objtrans)
				End If

			End If

			Return TEMPrtrn

		End Function

		'-----------------------------------
		'-----------------------------------
		Public Function Return_mmz_col(ByRef MyCE As ConcreteSection, ByRef MedZ As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String, ByRef Show_Equations As Boolean,
		ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

			' Counterpart of Return_mmy_col for the z moment: the rectangular divisor is b·h²
			' instead of b²·h. With b = 0.3, h = 0.5, fcd = 20000 and M = 150, the result is 150 /
			' 1500 = 0.1.
			Dim TEMPrtrn As Double

			' The circular branch uses the same 2·π·h³ divisor as the y value, so equal moments
			' about y and z give equal ratios.
			If MyCE.Type = 4 Then
				' BILOFO
				TEMPrtrn = Math.Abs(MedZ * myi.ConvLD) / (2 * Math.PI * h ^ 3 * fcd * MyI.ConvFY)

				tempS += "Normalized bending moment mz:" & vbCrLf
				tempS += "mz = ΜEd,z / (d * r^2 * π * fcd)= " & Math.Round(TEMPrtrn, 3) & vbCrLf
			Else
				' ConvLD and ConvFY bring the moment and the strength into consistent units before
				' the division.
				TEMPrtrn = Math.Abs(MedZ * myi.ConvLD) / (b * h ^ 2 * fcd * MyI.ConvFY)

				tempS += "Normalized bending moment mz:" & vbCrLf
				tempS += "mz = ΜEd,z / (b * h^2 * fcd)= " & Math.Round(TEMPrtrn, 3) & vbCrLf


				' The XML denominator is written as h²·b, which is the same product as b·h² in the
				' code.
				If Show_Equations = True Then
					MyXML.MyRow.Add("<row><c><x v='" & lstr(201) & "mz:'/></c></row>")
					Dim objtrans
					objtrans = "<row><c><x v=' m'/><s v='z'/><x v=' = '/></c><f v='0'><n><x v='M'/><s v='Ed,z'/></n><d><x v='h'/><e v='2'/><x v=' · b · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(TEMPrtrn, 3) & "'/></c></row>"

					MyXML.MyRow.Add(objtrans)
				End If

			End If

			Return TEMPrtrn

		End Function

		'--------------------------
		'--------------------------
		Public Function Return_reduction_multiplier(ByRef omega As Double, ByRef v As Double, ByRef MyCode As ConcreteCode) As Double

			' The multiplier lies between 0.75 and 1. Calc_As_col_req computes it and passes it
			' into Return_As_Rot_Req, where the circular branch multiplies by it.
			Dim TEMPrtrn As Double = 1

			' Any acc value other than 1 skips the table and means no reduction.
			If MyCode.acc <> 1 Then Return 1

			' Cases are tested in order, so each band runs from the previous bound up to this one.
			' For example, v = 0.2 with omega 0.3 falls in the 0.15 to 0.25 band and gives 0.94. A
			' NaN v matches no case and keeps the default 1.
			Select Case v
				' v here is v_col as computed by Calc_As_col_req; only Return_Graph_Omega receives
				' it negated. Values below -0.07 take the 0.94 reduction when omega is under 0.4.
				Case Is < -0.07
					If omega < 0.4 Then TEMPrtrn = 0.94 Else TEMPrtrn = 1
				' For -0.07 ≤ v < 0.1, the 0.94 reduction applies only to small omega below 0.2.
				Case Is < 0.1
					If omega < 0.2 Then TEMPrtrn = 0.94 Else TEMPrtrn = 1
				Case Is < 0.15
					' For 0.1 ≤ v < 0.15 there is no reduction, whatever omega is.
					TEMPrtrn = 1
				Case Is < 0.25
					If omega < 0.5 Then TEMPrtrn = 0.94 Else TEMPrtrn = 1
				' For 0.25 ≤ v < 0.35, any omega below 0.9 takes 0.94. For example, omega = 0.6
				' still gives 0.94.
				Case Is < 0.35
					If omega < 0.9 Then TEMPrtrn = 0.94 Else TEMPrtrn = 1
				' From v = 0.35 upward the factor never returns to 1: it is 0.89 below omega 0.4
				' and 0.94 otherwise.
				Case Is < 0.45
					If omega < 0.4 Then TEMPrtrn = 0.89 Else TEMPrtrn = 0.94
				' The upper bound 0.55 is inclusive. For v = 0.5 and omega = 0.25, the 0.1 test
				' fails, the 0.3 test passes, and the result is 0.84.
				Case Is <= 0.55
					' The single-line If with nested Else If works as a chain tested from the
					' smallest omega limit upward, so the first limit that omega is below decides
					' the factor.
					If omega < 0.1 Then TEMPrtrn = 0.79 Else If omega < 0.3 Then TEMPrtrn = 0.84 Else If omega < 0.6 Then TEMPrtrn = 0.89 Else TEMPrtrn = 0.94
				' This case takes every remaining v above 0.55. For example, v = 0.7 with omega =
				' 0.35 passes the 0.4 test and gives 0.84.
				Case Is > 0.55
					If omega < 0.2 Then TEMPrtrn = 0.75 Else If omega < 0.3 Then TEMPrtrn = 0.79 Else If omega < 0.4 Then TEMPrtrn = 0.84 Else If omega < 0.8 Then TEMPrtrn = 0.89 Else TEMPrtrn = 0.94
			End Select

			Return TEMPrtrn
		End Function

		'----------------------------------
		'----------------------------------
		Public Function Return_Omega_User(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef mmy As Double, ByRef mmz As Double, ByRef v As Double, ByRef D_H As Double, ByRef tempS As String,
										   ByRef MyXML As MyXML_Result) As Double

			' TEMPrtrn is passed to the FRM_Omega constructor together with the section index, v,
			' mmy, mmz and D_H. Whatever value it holds afterwards is what gets logged and
			' returned.
			Dim TEMPrtrn As Double


			Dim tempFRM As New FRM_Omega(0, Section_index, 0, TEMPrtrn, v, mmy, mmz, D_H)


			' The value is logged unrounded with CStr, unlike Return_Graph_Omega, which rounds to
			' 4 places.
			tempS += "Mechanical reinforcement ratio:" & vbCrLf
			tempS += "Omega = " & CStr(TEMPrtrn) & vbCrLf

			' This reads the shared Version_Show_Equations flag rather than a parameter, as the As
			' limit and area functions below also do.
			If Version_Show_Equations = True Then
				MyXML.MyRow.Add("<row><c><x v='" & lstr(202) & "'/></c></row>")
				Dim objtrans = "<row><c><x v='" & lstr(206) & CStr(TEMPrtrn) & "'/></c></row>"
				MyXML.MyRow.Add(objtrans)
			End If

			Return TEMPrtrn

		End Function

		'---------------------------------
		'-----------------------------------
		Public Function Return_As_Rot_Req(ByRef MyCE As ConcreteSection, ByRef omega As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef fyd As Double, ByRef tempS As String, ByRef MyI As ProjectInformation,
				ByRef Red_Factor As Double, ByRef MyXML As MyXML_Result) As Double

			' Converts the chart omega into a steel area, As = omega·Ac·fcd/fyd. For a 0.3 by 0.5
			' rectangle with omega 0.2, fcd 20000 and fyd 435000: 0.2·0.15·20000/435000 ≈ 0.00138.
			Dim TEMPrtrn As Double

			' h is the radius here, so h·h·π is the circle area; for H = 0.5 that is 0.25²·π ≈
			' 0.196. Red_Factor scales this branch.
			If MyCE.Type = 4 Then
				'BILOFO
				TEMPrtrn = Red_Factor * omega * h * h * Math.PI * fcd / fyd

				tempS += "Area of calculated required reinforcement:" & vbCrLf
				tempS += "As_rot_req = omega * r  * r  * π * fcd / fyd = " & Math.Round(TEMPrtrn, 2) & " " & MyI.UnitA & vbCrLf
			Else
				' No unit factor is applied, so the area comes out in whatever units b, h, fcd and
				' fyd share.
				TEMPrtrn = omega * b * h * fcd / fyd

				tempS += "Area of calculated required reinforcement:" & vbCrLf
				tempS += "As_rot_req = omega * b  * h  * fcd / fyd = " & Math.Round(TEMPrtrn, 2) & " " & MyI.UnitA & vbCrLf
			End If

			If Version_Show_Equations = True Then
				MyXML.MyRow.Add("<row><c><x v='" & lstr(203) & "'/></c></row>")

				' The circular XML row rounds to 3 places and the rectangular one to 2, while the
				' tempS text rounds both to 2.
				If MyCE.Type = 4 Then
					Dim objtrans = "<row><c><x v='A'/><s v='s,rot,req'/><x v=' = omega · r  · r · π · '/></c>"
					objtrans += "<f v='0'><n><x v='f'/><s v='cd'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & Math.Round(TEMPrtrn, 3) & " cm" & "'/><e v='2'/></c></row>"
					MyXML.MyRow.Add(objtrans)
				Else
					Dim objtrans = "<row><c><x v='A'/><s v='s,rot,req'/><x v=' = omega · b  · h  · '/></c>"
					objtrans += "<f v='0'><n><x v='f'/><s v='cd'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & Math.Round(TEMPrtrn, 2) & " cm" & "'/><e v='2'/></c></row>"

					MyXML.MyRow.Add(objtrans)
				End If
			End If


			Return TEMPrtrn


		End Function

		'------------------------------------------------------
		'-----------------------------------------------------
		Public Function Return_As_col_min(ByRef MyCE As ConcreteSection, ByRef b As Double, ByRef h As Double, ByRef fyd As Double, ByRef Ned As Double, ByRef tempS As String, ByRef MyI As ProjectInformation,
				ByRef MyXML As MyXML_Result, ByRef MyC As ConcreteCode) As Double


			' Returns the code minimum that Calc_As_col_req raises As_req to when the computed
			' area falls short.
			Dim TEMPrtrn As Double

			' If a code sets neither IsEC2 nor IsACI, no branch runs and 0 is returned, so no
			' minimum takes effect.
			If MyC.IsEC2 Then
				' Tr1 carries the sign of Ned, so a negative Ned gives a negative Tr1, and Max
				' then returns the area term Tr2.
				Dim Tr1 As Double, Tr2 As Double

				' ConvFY brings fyd into the force unit of Ned.
				Tr1 = 0.1 * Ned / (fyd * MyI.ConvFY)

				' The circular gross area again treats h as the radius, giving h·h·π.
				If MyCE.Type = 4 Then
					'BILOFO
					Tr2 = 0.002 * h * h * Math.PI
				Else
					Tr2 = 0.002 * b * h
				End If

				' For example, Ac = 30×50 gives 0.002·1500 = 3.0, which wins over an axial term of
				' 2.3.
				TEMPrtrn = Math.Max(Tr1, Tr2)

				tempS += "The minimum area of reinforcement is As_min = Max(0.1 * Ned / fyd, 0.002 * Ac) = " & Math.Round(TEMPrtrn, 3) & " " & MyI.UnitA & vbCrLf

				If Version_Show_Equations = True Then
					MyXML.MyRow.Add("<row><c><x v='" & lstr(204) & "'/></c></row>")
					Dim objtrans = "<row><c><x v='A'/><s v='s,min'/><x v=' = Max( 0.1 · '/></c>"
					objtrans += "<f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=', 0.002 · A'/><s v='c'/><x v=' ) = " & Math.Round(TEMPrtrn, 3) & " cm" & "'/><e v='2'/></c></row>"

					MyXML.MyRow.Add(objtrans)
				End If

			ElseIf MyC.IsACI Then
				' The ACI minimum receives only the section, the XML result and the project info;
				' b, h, fyd and Ned are not passed on.
				TEMPrtrn = ACI_Column_MinimumReinforcement(MyCE, MyXML, MyI)
			End If

			Return TEMPrtrn

		End Function

		''' <summary>
		''' Unlike Return_As_col_min, this takes the whole element plus a section index and reads
		''' the shape from MyCE.Sections(Section_index). The result has no axial term.
		''' </summary>
		Public Function Return_As_col_min_EC8(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef Ned As Double, ByRef tempS As String, ByRef MyI As ProjectInformation,
				ByRef MyXML As MyXML_Result) As Double

			Dim TEMPrtrn As Double

			' The minimum here is 1% of the gross area. For example, 30×50 gives 15.
			If MyCE.Sections(Section_index).Type = 4 Then
				'BILOFO
				TEMPrtrn = 0.01 * h * h * Math.PI
			Else
				TEMPrtrn = 0.01 * b * h
			End If

			tempS += "The minimum area of reinforcement is As_min =  0.01 * Ac = " & Math.Round(TEMPrtrn, 3) & " " & MyI.UnitA & vbCrLf

			If Version_Show_Equations = True Then
				MyXML.MyRow.Add("<row><c><x v='" & lstr(204) & "'/></c></row>")
				Dim objtrans = "<row><c><x v='A'/><s v='s,min'/><x v=' = 0.01 · A'/><s v='c'/><x v=' = " & Math.Round(TEMPrtrn, 2) & " cm'/><e v='2'/></c></row>"
				MyXML.MyRow.Add(objtrans)
			End If

			Return TEMPrtrn

		End Function

		'-------------------------------------------------
		'-------------------------------------------------
		Public Function Return_As_col_max(ByRef MyCE As ConcreteSection, ByRef b As Double, ByRef h As Double, ByRef tempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As ConcreteCode) As Double

			' Gives the cap that Calc_As_col_req applies after the minimum. For EC2 it is 4% of
			' the gross area, so a 30×50 rectangle gives 0.04·1500 = 60.
			Dim TEMPrtrn As Double

			If MyC.IsEC2 Then
				' The circle uses h as the radius: h = 25 gives 0.04·625·π ≈ 78.5.
				If MyCE.Type = 4 Then
					'BILOFO
					TEMPrtrn = 0.04 * h * h * Math.PI
				Else
					TEMPrtrn = 0.04 * b * h
				End If

				tempS += "The maximum area of reinforcement is As_max = 0.04 * Ac = " & Math.Round(TEMPrtrn, 3) & " " & MyI.UnitA & vbCrLf

				If Version_Show_Equations = True Then
					MyXML.MyRow.Add("<row><c><x v='" & lstr(205) & "'/></c></row>")
					Dim objtrans = "<row><c><x v='A'/><s v='s,max'/><x v=' = 0.04 · A'/><s v='c'/><x v=' = " & Math.Round(TEMPrtrn, 2) & " cm'/><e v='2'/></c></row>"

					MyXML.MyRow.Add(objtrans)
				End If

			Else

				' Every code that is not EC2 takes the ACI maximum, unlike the minimum, which
				' checks IsACI.
				TEMPrtrn = ACI_Column_MaximumReinforcement(MyCE, MyXML, MyI)

			End If

			Return TEMPrtrn

		End Function

		''' <summary>
		''' Looks omega up on a bitmap interaction diagram. It chooses the image and its XML
		''' calibration by shape, steel grade, D_H and Reinf_Type, then reads the point at v and the
		''' moments. Omega goes to the picker ByRef, and the Boolean reports whether a value was
		''' read.
		''' </summary>
		Public Function Return_Graph_Omega(ByRef Myce As ConcreteSection, ByRef Reinf_Type As Integer, ByRef mmy As Double, ByRef mmz As Double, ByRef v As Double, ByRef D_H As Double, ByRef Omega As Double, ByRef tempS As String, ByRef MyI As ProjectInformation) As Boolean

			Dim TEMPgraph As System.Drawing.Image

			Dim myPICKER As New PixelValuePick
			' All files are resolved under a Diagrams folder in ParentDirectory. Circular sections
			' use a Circular subfolder; other sections use one subfolder per reinforcement
			' arrangement.
			Dim path_diag As String = IO.Path.Combine(ParentDirectory, "Diagrams")
			Dim path_diagSYM, path_diag_param As String
			Dim TEMPrtrn As Boolean

			Dim MY_mmy(7) As PixelValuePick

			Dim Ig As Integer, Mrd_y As Double, Mrd_z As Double
			'-------------------------------------------------

			Mrd_y = mmy
			Mrd_z = mmz
			' The larger normalised moment always goes to y, so swapping mmy and mmz reads the
			' same diagram point.
			Mrd_y = Math.Max(mmy, mmz)
			Mrd_z = Math.Min(mmy, mmz)


			' All eight entries are created before ReadXML fills them.
			For Ig = 0 To 7
				MY_mmy(Ig) = New PixelValuePick()
			Next

			Dim Circular As Boolean = False

			' Circular sections pick their diagram by steel grade alone; D_H and Reinf_Type play
			' no part.
			If Myce.Type = 4 Then
				path_diag = IO.Path.Combine(path_diag, "Circular")
				' Fy in MPa is rounded to a whole number first, and everything above 400 uses the S500
				' files. Math.Round rounds halves to even, so 400.5 becomes 400 and still uses
				' S400.
				Select Case Math.Round(Myce.Fy * UnitConvert(MyI.UnitSystem - 1).FC / UnitConvert(eUNIT_SYSTEM.SI - 1).FC, 0)
					' Fy is scaled by the ratio of the project unit system's factor to the SI
					' factor, so the 400 limit is compared in SI strength units.
					Case Is <= 400
						path_diagSYM = IO.Path.Combine(path_diag, "Col_S400.BMP")
						path_diag_param = IO.Path.Combine(path_diag, "Circular_S400.XML")
					Case Else
						path_diagSYM = IO.Path.Combine(path_diag, "Col_S500.BMP")
						path_diag_param = IO.Path.Combine(path_diag, "Circular_S500.XML")
				End Select
				Circular = True
			Else

				' Below 0.075 uses the 0.05 diagram, 0.075 to 0.125 inclusive uses 0.10, and above
				' 0.125 uses 0.15. Only Reinf_Type 0 (edge bars) or 1 (continuous) selects a file.
				Select Case D_H
					' If Reinf_Type is neither 0 nor 1, no file is chosen and path_diagSYM stays
					' Nothing, which Image.FromFile rejects with an exception.
					Case Is < 0.075
						Select Case Reinf_Type
							Case 0
								path_diag = IO.Path.Combine(path_diag, "Reinforcement_at_4_edges")
								path_diagSYM = IO.Path.Combine(path_diag, "Point_Reinf_d_h_005.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_05.XML")
							Case 1
								path_diag = IO.Path.Combine(path_diag, "Continuous_Reinforcement")
								path_diagSYM = IO.Path.Combine(path_diag, "Cont_Reinf_d_h_005.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_05.XML")
						End Select
					Case 0.075 To 0.125
						Select Case Reinf_Type
							Case 0
								path_diag = IO.Path.Combine(path_diag, "Reinforcement_at_4_edges")
								path_diagSYM = IO.Path.Combine(path_diag, "Point_Reinf_d_h_010.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_10.XML")
							Case 1
								path_diag = IO.Path.Combine(path_diag, "Continuous_Reinforcement")
								path_diagSYM = IO.Path.Combine(path_diag, "Cont_Reinf_d_h_010.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_10.XML")
						End Select
					Case Is > 0.125
						Select Case Reinf_Type
							Case 0
								path_diag = IO.Path.Combine(path_diag, "Reinforcement_at_4_edges")
								path_diagSYM = IO.Path.Combine(path_diag, "Point_Reinf_d_h_015.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_15.XML")
							Case 1
								path_diag = IO.Path.Combine(path_diag, "Continuous_Reinforcement")
								path_diagSYM = IO.Path.Combine(path_diag, "Cont_Reinf_d_h_015.BMP")
								path_diag_param = IO.Path.Combine(path_diag, "GraphSettings_15.XML")
						End Select
				End Select
			End If


			' The calibration XML is read before the image is opened, and the same array goes to
			' whichever lookup runs below.
			myPICKER.ReadXML(path_diag_param, MY_mmy)
			' Image.FromFile throws if the diagram file is not found under ParentDirectory.
			TEMPgraph = System.Drawing.Image.FromFile(path_diagSYM)

			' Rectangular diagrams take v first, then both moments, with the larger moment in
			' Mrd_y.
			If Circular = False Then
				'----------------------------------------------
				TEMPrtrn = myPICKER.ReturnValueFromSectorVal(TEMPgraph, v, Mrd_y, Mrd_z, MY_mmy, TempECHO, Omega)
			Else
				'BILOFO
				Dim tempmm As Double = Math.Sqrt((Mrd_y ^ 2 + Mrd_z ^ 2))

				' The argument order differs from the rectangular call: 0 comes first, then the
				' resultant moment, then v.
				TEMPrtrn = myPICKER.ReturnValueFromSectorVal(TEMPgraph, 0, tempmm, v, MY_mmy, TempECHO, Omega)
				'----------------------------------------------
			End If

			' Dispose releases the bitmap and the file lock that Image.FromFile holds until then.
			TEMPgraph.Dispose()

			' False means the point lies outside the diagram, so Omega is not reported.
			If TEMPrtrn = True Then
				' Rounding to 4 places affects only this log line.
				tempS += "Omega = " & CStr(Math.Round(Omega, 4)) & vbCrLf
			Else
				tempS += "Value exceeds omega tables - need to increase section dimensions or material quality" & vbCrLf
			End If

			Return TEMPrtrn

		End Function

		''' <summary>
		''' Converts a required area into a count of the section's first bar type. The count is
		''' stored in NbarsColumnRequired, and the count, bar area and name are returned through the
		''' ByRef arguments.
		''' </summary>
		Public Sub Calc_of_placed_bars_Columns(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef N_bars As Integer, ByRef As_bar As Double, ByRef Reinf_name As String, ByRef As_req As Double)

			' Only the first bar type of the section sets the bar area and name.
			As_bar = MyCE.Sections(Section_index).RStop(0).R.Ast
			Reinf_name = MyCE.Sections(Section_index).RStop(0).R.Name
			Dim exactBarCount As Double = As_req / As_bar

			' Rounds up to whole bars. For example, 10.5 / 3.14 = 3.34 gives 4 bars, while an
			' exact quotient of 2 stays 2 before the floor below.
			If Int(exactBarCount) = exactBarCount Then
				N_bars = Int(exactBarCount)
			Else
				N_bars = Int(exactBarCount) + 1
			End If

			' At least four bars are always placed, even when As_req is zero.
			If N_bars < 4 Then
				N_bars = 4
			End If

			' The stored count is the value after the four-bar floor has been applied.
			MyCE.Sections(Section_index).NbarsColumnRequired = N_bars

		End Sub

		''' <summary>
		''' Returns the axial resistance Ac·fcd + As·fyd, with each term converted by ConvFY into
		''' the force unit.
		''' </summary>
		Public Function Return_Nrd(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef fyd As Double, ByRef As_prov As Double, ByRef tempS As String,
				ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

			Dim TEMPrtrn As Double

			' The b·h area is used for every section type. For example, 0.3·0.5·20000 +
			' 0.002·435000 = 3000 + 870 = 3870.
			TEMPrtrn = b * h * fcd * MyI.ConvFY + As_prov * fyd * MyI.ConvFY

			tempS += "Design strength to axial force:" & vbCrLf
			tempS += "NRd = Ac*fcd + As*fyd = " & Math.Round(TEMPrtrn, 3) & " " & MyI.UnitF & vbCrLf

			If Version_Show_Equations = True Then
				MyXML.MyRow.Add("<row><c><x v='" & lstr(208) & "'/></c></row>")
				Dim objtrans = "<row><c><x v='N'/><s v='RD'/><x v=' = A'/><s v='c'/><x v=' · f'/><s v='scd'/><x v=' + A'/><s v='s'/><x v=' · f'/><s v='yd'/><x v=' = " & Math.Round(TEMPrtrn, 3) & "'/></c></row>"
				MyXML.MyRow.Add(objtrans)
			End If

			Return TEMPrtrn

		End Function

		''' <summary>
		''' Provides the Ned/Nrd ratio that Return_a_column_calc takes; the sign of Ned carries
		''' through to the ratio.
		''' </summary>
		Public Function Return_Ned_Nrd(ByRef Ned As Double, ByRef Nrd As Double, ByRef TempS As String) As Double

			Dim TEMPrtrn As Double

			' Floating-point division: Nrd = 0 gives Infinity or NaN rather than an exception.
			TEMPrtrn = Ned / Nrd

			Return TEMPrtrn

		End Function

		''' <summary>
		''' Exponential fit of the coefficient a against Ned/Nrd that rises steadily with the ratio.
		''' Negative ratios give values below 0.9159; for example, -0.5 gives 0.9159·e^-0.378 ≈
		''' 0.627.
		''' </summary>
		Public Function Return_a_column_calc(ByRef Ned_Nrd As Double, ByRef TempS As String, ByRef MyXML As MyXML_Result) As Double

			Dim TEMPrtrn As Double

			' For example, a ratio of 0 gives 0.916, 0.5 gives 1.337, and 1.0 gives 1.952.
			TEMPrtrn = 0.9159 * Math.Exp(0.7567 * Ned_Nrd)

			TempS += "Coefficient depending on the ratio N,ED/N,RD:" & vbCrLf
			TempS += "a= " & Math.Round(TEMPrtrn, 3) & vbCrLf

			If Version_Show_Equations = True Then
				MyXML.MyRow.Add("<row><c><x v='" & lstr(209) & "N,ED/N,RD" & lstr(222) & "'/></c></row>")
				Dim objtrans = "<row><c><x v='a = " & Math.Round(TEMPrtrn, 3) & "'/></c></row>"
				MyXML.MyRow.Add(objtrans)
			End If

			Return TEMPrtrn

		End Function

	End Class


	'-------------------------

End Module
