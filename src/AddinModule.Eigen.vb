' Computes natural frequencies and mode shapes by power iteration on MatA, the product of the
' Invert matrix that InverseMatrix1 fills from StiffnessArray and the diagonal of MassArray. The
' first mode comes from iterating MatA directly. Each later mode comes from iterating VectorC,
' which is MatA multiplied by sweeping matrices built from the earlier mode shapes, so modes
' already found drop out. Mode k is left in column k of ModeArray, scaled so its largest-magnitude
' entry is 1, and its frequency is left in Frequency(k). Every array is used from index 1; index 0
' is never read.
Imports Microsoft.Office.Core
Imports ADXAddinModule = AddinExpress.MSO.ADXAddinModule

Imports Microsoft.Office.Interop.Excel
Partial Public Class AddinModule
    Inherits ADXAddinModule
	
	''' <summary>
	''' If any iteration loop reaches its cap, message boxes are shown and the Sub returns early, so
	''' results are partial. When that happens for mode 1, Frequency has not yet been created.
	''' </summary>
	Private Sub Eigen(ByRef NumberofModes As Object, ByRef nArraySize As Object, ByRef StiffnessArray As Object, ByRef MassArray As Object, ByRef Frequency As Object, ByRef ModeArray As Object)
        Dim Invert As Object = New Object(CInt(nArraySize), CInt(nArraySize)) {}
        Dim m As Integer, Iterations As Integer, tolerance As Double, Residual As Double, DominantEigenvalue As Double, g As Double, h As Integer, p As Integer, i As Integer
        Dim MatA(,) As Double, VectorC(,) As Double, TT(,) As Double, KK(,) As Double, ik(,) As Double, U() As Double
        Dim t As Integer, s As Double, SignedMax As Double, Denom As Double
        Call InverseMatrix1(nArraySize, StiffnessArray, Invert)
        ' The tolerance is compared with the sum of absolute differences over all m entries, not
        ' with each entry, so larger systems face a stricter test per entry.
        tolerance = 1.0E-04
        m = CInt(nArraySize)
        ReDim MatA(m, m)
        For p = 1 To m
            For h = 1 To m
                ' Only the diagonal of MassArray enters MatA. The largest eigenvalue of MatA is
                ' 1/ω² of the lowest mode, which is why plain power iteration yields mode 1 first.
                MatA(p, h) = Invert(p, h) * MassArray(h, h)
            Next h
        Next p
        ReDim ModeArray(m, CInt(NumberofModes))
        For p = 1 To m
            ModeArray(p, 1) = Rnd()
        Next p
        For p = 1 To m
            ' g starts at the Double default of 0, so this loop finds the largest random entry.
            ' Dividing by it below scales the start vector to a peak of 1.
            If g < ModeArray(p, 1) Then
                g = ModeArray(p, 1)
            End If
        Next p
        For p = 1 To m
            ModeArray(p, 1) = ModeArray(p, 1) / (g)
        Next p
        ReDim U(m)
        Iterations = 0
        Residual = 1
        g = 0
        ' Residual is preset to 1 and left alone on the first pass, because there is no earlier
        ' vector to compare with yet.
        While Residual > tolerance
            For p = 1 To m
                U(p) = 0
            Next p
            For p = 1 To m
                For h = 1 To m
                    U(p) = U(p) + MatA(p, h) * ModeArray(h, 1)
                Next h
            Next p
            If Iterations > 0 Then s = g
            g = 0
            For p = 1 To m
                If g < Math.Abs(U(p)) Then
                    g = Math.Abs(U(p))
                    ' The sign of the peak entry is kept so the normalized vector's peak is always
                    ' +1. A vector that flipped sign every pass would never meet the tolerance.
                    SignedMax = U(p)
                End If
            Next p
            For p = 1 To m
                U(p) = U(p) / SignedMax
            Next p
            If Iterations > 0 Then
                Residual = 0
                For p = 1 To m
                    Residual = Residual + Math.Abs(ModeArray(p, 1) - U(p))
                Next p
            End If
            For p = 1 To m
                ModeArray(p, 1) = U(p)
            Next p
            If Iterations = 10000 Then MsgBox("10000 iterations for 1st mode") : MsgBox(Residual) : Exit Sub
            Iterations = Iterations + 1
        End While
        ' g is the peak magnitude of MatA·x before scaling, with x's own peak equal to 1, so it
        ' estimates the dominant eigenvalue λ.
        DominantEigenvalue = g
        'number of modes selected, main program to eigen, resptimes! 
        Frequency = New Object(CInt(NumberofModes)) {}

        ' This is 1/(2π)·√(1/λ). For example, λ = 0.01 gives √100 = 10, and 10/(2·3.14159) ≈ 1.59.
        Frequency(1) = 1 / (2 * 3.14159) * (1 / DominantEigenvalue) ^ 0.5
        'number of modes 1 only
        If NumberofModes = 1 Then Exit Sub

        Dim k1 As Integer
        k1 = 2
        ReDim TT(m, m)
        ReDim KK(1, m)
        ReDim ik(m, m)
        ReDim VectorC(m, m)
        ' trans holds the first mode shape φ as a 1-by-m row, φᵀ.
        Dim trans(1, m) As Double

        For p = 1 To m
            trans(1, p) = ModeArray(p, 1)
        Next p


        For p = 1 To m
            For h = 1 To m
                For i = 1 To 1
                    ' The i loop runs once, so TT becomes the outer product φφᵀ.
                    TT(p, h) = TT(p, h) + ModeArray(p, i) * trans(i, h)
                Next i
            Next h
        Next p

        For p = 1 To m
            For h = 1 To m
                ' Right-multiplying by the mass diagonal gives φφᵀM.
                ik(p, h) = TT(p, h) * MassArray(h, h)
            Next h
        Next p

        For p = 1 To 1
            For h = 1 To m
                For i = 1 To m
                    ' KK is the row φᵀM. Here the full MassArray row is used, not only its
                    ' diagonal.
                    KK(p, h) = KK(p, h) + trans(p, i) * MassArray(i, h)
                Next i
            Next h
        Next p

        Denom = 0
        For p = 1 To 1
            For h = 1 To 1
                For i = 1 To m
                    ' Denom is φᵀMφ. Every entry of ik is divided by it below, so a zero value
                    ' would break the sweep.
                    Denom = Denom + KK(p, i) * ModeArray(i, h)
                Next i
            Next h
        Next p

        'invert K times M/////////////////////////////// 

        For p = 1 To m
            For h = 1 To m
                ik(p, h) = ik(p, h) / Denom
            Next h
        Next p

        For p = 1 To m
            For h = 1 To m
                ' This turns ik into I − φφᵀM/(φᵀMφ), which cancels any component along mode 1.
                If p = h Then ik(p, h) = 1 - ik(p, h)
                If p <> h Then ik(p, h) = -(1) * ik(p, h)
            Next h
        Next p

        For p = 1 To m
            For h = 1 To m
                VectorC(p, h) = 0
            Next h
        Next p

        For p = 1 To m
            For h = 1 To m
                For i = 1 To m
                    ' VectorC = MatA·S. Iterating it therefore converges to the next mode, not
                    ' back to mode 1.
                    VectorC(p, h) = VectorC(p, h) + MatA(p, i) * ik(i, h)
                Next i
            Next h
        Next p

        'initial  guess vector set 

        For p = 1 To m
            ' A fresh random start vector is used for mode 2, normalized the same way as for mode
            ' 1.
            ModeArray(p, 2) = Rnd()
        Next p

        g = 0
        For p = 1 To m
            If g < ModeArray(p, 2) Then
                g = ModeArray(p, 2)
            End If
        Next p

        For p = 1 To m
            ModeArray(p, 2) = ModeArray(p, 2) / (g)
        Next p

        Iterations = 0
        Residual = 1
        g = 0
        While Residual > tolerance
            For p = 1 To m
                U(p) = 0
            Next p
            For p = 1 To m
                For h = 1 To m
                    U(p) = U(p) + VectorC(p, h) * ModeArray(h, k1)
                Next h
            Next p

            g = 0
            For p = 1 To m
                If g < Math.Abs(U(p)) Then
                    g = Math.Abs(U(p))
                    ' t records the sign of the peak entry. Dividing by t·g equals dividing by the
                    ' signed peak, as SignedMax did for mode 1.
                    If U(p) < 0 Then t = -1 Else t = 1
                End If
            Next p

            For p = 1 To m
                U(p) = U(p) / (t * g)
            Next p

            If Iterations > 0 Then
                Residual = 0
                For p = 1 To m
                    Residual = Residual + Math.Abs(ModeArray(p, 2) - U(p))
                Next p
            End If
            For p = 1 To m
                ModeArray(p, k1) = U(p)
            Next p


            ' Mode 2 is capped at 1000 passes, while the other modes are capped at 10000.
            If Iterations = 1000 Then MsgBox("1000 iterations for mode 2") : MsgBox(Residual) : Exit Sub
            Iterations = Iterations + 1
        End While

        DominantEigenvalue = g

        Frequency(k1) = 1 / (2 * 3.14159) * (1 / DominantEigenvalue) ^ 0.5
        'number of modes 2 only
        If NumberofModes = 2 Then Exit Sub
        ' U1 is a column copy of the previous mode and U1T its row form. Together they build each
        ' further sweep.
        Dim U1(m, 1), U1T(1, m), SweepMat(m, m), SweptVectorC(m, m) As Double
        ' matrices to be used with bi which is a column vector start k for k=3 then increment 
        ' continue for all modes 
        While k1 <> NumberofModes
            k1 = k1 + 1
            ' TT and KK are built with +=, so they must be cleared each pass. Otherwise the
            ' previous mode's products would carry over.
            ReDim TT(m, m)
            For p = 1 To m
                KK(1, p) = 0
            Next p
            For p = 1 To m
                ' Only the mode just found is swept here, because VectorC already holds the sweeps
                ' for all earlier modes.
                U1(p, 1) = ModeArray(p, k1 - 1)
            Next p

            For p = 1 To m
                U1T(1, p) = U1(p, 1)
            Next p

            For p = 1 To m
                For h = 1 To m
                    For i = 1 To 1
                        TT(p, h) = TT(p, h) + U1(p, i) * U1T(i, h)
                    Next i
                Next h
            Next p

            ReDim SweepMat(m, m)
            For p = 1 To m
                For h = 1 To m
                    SweepMat(p, h) = TT(p, h) * MassArray(h, h)
                Next h
            Next p

            For p = 1 To 1
                For h = 1 To m
                    For i = 1 To m
                        KK(p, h) = KK(p, h) + U1T(p, i) * MassArray(i, h)
                    Next i
                Next h
            Next p

            Denom = 0
            For p = 1 To 1
                For h = 1 To 1
                    For i = 1 To m
                        Denom = Denom + KK(p, i) * U1(i, h)
                    Next i
                Next h
            Next p

            'invert

            For p = 1 To m
                For h = 1 To m
                    SweepMat(p, h) = SweepMat(p, h) / Denom
                Next h
            Next p


            For p = 1 To m
                For h = 1 To m
                    If p = h Then SweepMat(p, h) = 1 - SweepMat(p, h)
                    If p <> h Then SweepMat(p, h) = -(1) * SweepMat(p, h)
                Next h
            Next p

            ' SweptVectorC is an accumulator and is zeroed by the ReDim before the product.
            ReDim SweptVectorC(m, m)

            For p = 1 To m
                For h = 1 To m
                    For i = 1 To m
                        SweptVectorC(p, h) = SweptVectorC(p, h) + VectorC(p, i) * SweepMat(i, h)
                    Next i
                Next h
            Next p

            For p = 1 To m
                For h = 1 To m
                    ' VectorC is overwritten with the swept product. After pass k it excludes
                    ' modes 1 through k−1.
                    VectorC(p, h) = SweptVectorC(p, h)
                Next h
            Next p

            'rest after process
            For p = 1 To m
                ' Each new mode starts from its own random vector, scaled to a peak of 1 below.
                ModeArray(p, k1) = Rnd()
            Next p

            g = 0
            For p = 1 To m
                If g < ModeArray(p, k1) Then
                    g = ModeArray(p, k1)
                End If
            Next p

            For p = 1 To m
                ModeArray(p, k1) = ModeArray(p, k1) / (g)
            Next p

            Iterations = 0
            Residual = 1
            While Residual > tolerance


                For p = 1 To m
                    U(p) = 0
                Next p

                For p = 1 To m
                    For h = 1 To m
                        U(p) = U(p) + VectorC(p, h) * ModeArray(h, k1)
                    Next h
                Next p

                g = 0
                For p = 1 To m
                    If g < Math.Abs(U(p)) Then
                        g = Math.Abs(U(p))
                        If U(p) < 0 Then t = -1 Else t = 1
                    End If
                Next p

                For p = 1 To m
                    U(p) = U(p) / (t * g)
                Next p

                If Iterations > 0 Then
                    Residual = 0
                    For p = 1 To m
                        Residual = Residual + Math.Abs(ModeArray(p, k1) - U(p))
                    Next p
                End If
                For p = 1 To m
                    ModeArray(p, k1) = U(p)
                Next p


                ' At the cap, the mode number and the last residual are shown before the Sub
                ' returns.
                If Iterations = 10000 Then MsgBox("10000 iterations for mode") : MsgBox(k1) : MsgBox(Residual) : Exit Sub
                Iterations = Iterations + 1
            End While

            DominantEigenvalue = g

            ' The frequency for mode k1 uses the same 1/(2π)·√(1/λ) formula as the first two
            ' modes.
            Frequency(k1) = 1 / (2 * 3.14159) * (1 / DominantEigenvalue) ^ 0.5
        End While
    End Sub
End Class
