' Builds and uses the matrices of a two-dimensional frame analysis: element stiffness rotated into
' global axes, force vectors rotated by the same rotation, unknown displacements solved from an
' already inverted stiffness partition, and a Gauss-Jordan matrix inverse. Each method works only
' on the arrays passed to it and shares no state with the others. All arrays are used from index
' 1, and index 0 is left unused. Each element has six entries: 1–3 belong to one end and 4–6 to
' the other, with 3 and 6 left unrotated. ModalFrameStress needs the inverse of the free-entry
' stiffness before it runs, and InverseMatrix can supply it.
Imports System.Runtime.InteropServices
Imports AddinExpress.XL
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Writes the element's global stiffness, T transposed times k times T, into the caller's
    ''' DMatrix, which must allow indices 1 to 6. ElementT picks which local k is built. Any value
    ''' other than 1 to 4 leaves k at zero, so DMatrix comes back all zeros. A zero Length gives
    ''' infinite or NaN entries, not an exception, because the arithmetic is on Doubles.
    ''' </summary>
    Private Sub FrameStiffness(ByVal SegmentEI As Double, ByVal SegmentEA As Double, ByVal Length As Double, ByVal cosSegment As Double, ByVal sinSegment As Double, ByVal ElementT As Double, ByVal DMatrix As Double(,))
        ' Declaring (6, 6) gives indices 0 to 6, so the 1-based loops below fit.
        Dim StiffnessMatrix(6, 6) As Double
        Dim GlobalTransform(6, 6) As Double
        Dim TransformTranspose(6, 6) As Double
        Dim DummyMatrix(6, 6) As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Full bending element: both rotations (3 and 6) carry the 4EI/L and 2EI/L terms, and the
        ' axial pair sits in rows and columns 1 and 4.
        If ElementT = 1 Then
            StiffnessMatrix(1, 1) = SegmentEA / Length
            StiffnessMatrix(1, 2) = 0
            StiffnessMatrix(1, 3) = 0
            StiffnessMatrix(1, 4) = -SegmentEA / Length
            StiffnessMatrix(1, 5) = 0
            StiffnessMatrix(1, 6) = 0
            StiffnessMatrix(2, 1) = 0
            StiffnessMatrix(2, 2) = 12 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 3) = 6 * SegmentEI / Length ^ 2
            StiffnessMatrix(2, 4) = 0
            StiffnessMatrix(2, 5) = -12 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 6) = 6 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 1) = 0
            StiffnessMatrix(3, 2) = 6 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 3) = 4 * SegmentEI / Length
            StiffnessMatrix(3, 4) = 0
            StiffnessMatrix(3, 5) = -6 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 6) = 2 * SegmentEI / Length
            StiffnessMatrix(4, 1) = -SegmentEA / Length
            StiffnessMatrix(4, 2) = 0
            StiffnessMatrix(4, 3) = 0
            StiffnessMatrix(4, 4) = SegmentEA / Length
            StiffnessMatrix(4, 5) = 0
            StiffnessMatrix(4, 6) = 0
            StiffnessMatrix(5, 1) = 0
            StiffnessMatrix(5, 2) = -12 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 3) = -6 * SegmentEI / Length ^ 2
            StiffnessMatrix(5, 4) = 0
            StiffnessMatrix(5, 5) = 12 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 6) = -6 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 1) = 0
            StiffnessMatrix(6, 2) = 6 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 3) = 2 * SegmentEI / Length
            StiffnessMatrix(6, 4) = 0
            StiffnessMatrix(6, 5) = -6 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 6) = 4 * SegmentEI / Length
        End If

        ' Row and column 6 are zero, so rotation at the second end takes no moment. The other
        ' bending terms drop to the 3EI forms that this leaves.
        If ElementT = 2 Then
            StiffnessMatrix(1, 1) = SegmentEA / Length
            StiffnessMatrix(1, 2) = 0
            StiffnessMatrix(1, 3) = 0
            StiffnessMatrix(1, 4) = -SegmentEA / Length
            StiffnessMatrix(1, 5) = 0
            StiffnessMatrix(1, 6) = 0
            StiffnessMatrix(2, 1) = 0
            StiffnessMatrix(2, 2) = 3 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 3) = 3 * SegmentEI / Length ^ 2
            StiffnessMatrix(2, 4) = 0
            StiffnessMatrix(2, 5) = -3 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 6) = 0
            StiffnessMatrix(3, 1) = 0
            StiffnessMatrix(3, 2) = 3 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 3) = 3 * SegmentEI / Length
            StiffnessMatrix(3, 4) = 0
            StiffnessMatrix(3, 5) = -3 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 6) = 0
            StiffnessMatrix(4, 1) = -SegmentEA / Length
            StiffnessMatrix(4, 2) = 0
            StiffnessMatrix(4, 3) = 0
            StiffnessMatrix(4, 4) = SegmentEA / Length
            StiffnessMatrix(4, 5) = 0
            StiffnessMatrix(4, 6) = 0
            StiffnessMatrix(5, 1) = 0
            StiffnessMatrix(5, 2) = -3 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 3) = -3 * SegmentEI / Length ^ 2
            StiffnessMatrix(5, 4) = 0
            StiffnessMatrix(5, 5) = 3 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 6) = 0
            StiffnessMatrix(6, 1) = 0
            StiffnessMatrix(6, 2) = 0
            StiffnessMatrix(6, 3) = 0
            StiffnessMatrix(6, 4) = 0
            StiffnessMatrix(6, 5) = 0
            StiffnessMatrix(6, 6) = 0
        End If

        ' The same as case 2 but for the first end: row and column 3 are zero, and the 3EI terms
        ' move to rows and columns 2, 5 and 6.
        If ElementT = 3 Then
            StiffnessMatrix(1, 1) = SegmentEA / Length
            StiffnessMatrix(1, 2) = 0
            StiffnessMatrix(1, 3) = 0
            StiffnessMatrix(1, 4) = -SegmentEA / Length
            StiffnessMatrix(1, 5) = 0
            StiffnessMatrix(1, 6) = 0
            StiffnessMatrix(2, 1) = 0
            StiffnessMatrix(2, 2) = 3 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 3) = 0
            StiffnessMatrix(2, 4) = 0
            StiffnessMatrix(2, 5) = -3 * SegmentEI / Length ^ 3
            StiffnessMatrix(2, 6) = 3 * SegmentEI / Length ^ 2
            StiffnessMatrix(3, 1) = 0
            StiffnessMatrix(3, 2) = 0
            StiffnessMatrix(3, 3) = 0
            StiffnessMatrix(3, 4) = 0
            StiffnessMatrix(3, 5) = 0
            StiffnessMatrix(3, 6) = 0
            StiffnessMatrix(4, 1) = -SegmentEA / Length
            StiffnessMatrix(4, 2) = 0
            StiffnessMatrix(4, 3) = 0
            StiffnessMatrix(4, 4) = SegmentEA / Length
            StiffnessMatrix(4, 5) = 0
            StiffnessMatrix(4, 6) = 0
            StiffnessMatrix(5, 1) = 0
            StiffnessMatrix(5, 2) = -3 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 3) = 0
            StiffnessMatrix(5, 4) = 0
            StiffnessMatrix(5, 5) = 3 * SegmentEI / Length ^ 3
            StiffnessMatrix(5, 6) = -3 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 1) = 0
            StiffnessMatrix(6, 2) = 3 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 3) = 0
            StiffnessMatrix(6, 4) = 0
            StiffnessMatrix(6, 5) = -3 * SegmentEI / Length ^ 2
            StiffnessMatrix(6, 6) = 3 * SegmentEI / Length
        End If

        ' Only the axial terms EA/L remain, so this element resists stretch along its axis and
        ' nothing else.
        If ElementT = 4 Then
            StiffnessMatrix(1, 1) = SegmentEA / Length
            StiffnessMatrix(1, 2) = 0
            StiffnessMatrix(1, 3) = 0
            StiffnessMatrix(1, 4) = -SegmentEA / Length
            StiffnessMatrix(1, 5) = 0
            StiffnessMatrix(1, 6) = 0
            StiffnessMatrix(2, 1) = 0
            StiffnessMatrix(2, 2) = 0
            StiffnessMatrix(2, 3) = 0
            StiffnessMatrix(2, 4) = 0
            StiffnessMatrix(2, 5) = 0
            StiffnessMatrix(2, 6) = 0
            StiffnessMatrix(3, 1) = 0
            StiffnessMatrix(3, 2) = 0
            StiffnessMatrix(3, 3) = 0
            StiffnessMatrix(3, 4) = 0
            StiffnessMatrix(3, 5) = 0
            StiffnessMatrix(3, 6) = 0
            StiffnessMatrix(4, 1) = -SegmentEA / Length
            StiffnessMatrix(4, 2) = 0
            StiffnessMatrix(4, 3) = 0
            StiffnessMatrix(4, 4) = SegmentEA / Length
            StiffnessMatrix(4, 5) = 0
            StiffnessMatrix(4, 6) = 0
            StiffnessMatrix(5, 1) = 0
            StiffnessMatrix(5, 2) = 0
            StiffnessMatrix(5, 3) = 0
            StiffnessMatrix(5, 4) = 0
            StiffnessMatrix(5, 5) = 0
            StiffnessMatrix(5, 6) = 0
            StiffnessMatrix(6, 1) = 0
            StiffnessMatrix(6, 2) = 0
            StiffnessMatrix(6, 3) = 0
            StiffnessMatrix(6, 4) = 0
            StiffnessMatrix(6, 5) = 0
            StiffnessMatrix(6, 6) = 0
        End If

        ' Rotation matrix: rows 1–2 and 4–5 turn global x,y into local axial and transverse
        ' components, while 3 and 6 pass through unchanged. For cos=1 and sin=0 this is the
        ' identity, so DMatrix equals the local matrix.
        GlobalTransform(1, 1) = cosSegment
        GlobalTransform(1, 2) = sinSegment
        GlobalTransform(1, 3) = 0
        GlobalTransform(1, 4) = 0
        GlobalTransform(1, 5) = 0
        GlobalTransform(1, 6) = 0
        GlobalTransform(2, 1) = -sinSegment
        GlobalTransform(2, 2) = cosSegment
        GlobalTransform(2, 3) = 0
        GlobalTransform(2, 4) = 0
        GlobalTransform(2, 5) = 0
        GlobalTransform(2, 6) = 0
        GlobalTransform(3, 1) = 0
        GlobalTransform(3, 2) = 0
        GlobalTransform(3, 3) = 1
        GlobalTransform(3, 4) = 0
        GlobalTransform(3, 5) = 0
        GlobalTransform(3, 6) = 0
        GlobalTransform(4, 1) = 0
        GlobalTransform(4, 2) = 0
        GlobalTransform(4, 3) = 0
        GlobalTransform(4, 4) = cosSegment
        GlobalTransform(4, 5) = sinSegment
        GlobalTransform(4, 6) = 0
        GlobalTransform(5, 1) = 0
        GlobalTransform(5, 2) = 0
        GlobalTransform(5, 3) = 0
        GlobalTransform(5, 4) = -sinSegment
        GlobalTransform(5, 5) = cosSegment
        GlobalTransform(5, 6) = 0
        GlobalTransform(6, 1) = 0
        GlobalTransform(6, 2) = 0
        GlobalTransform(6, 3) = 0
        GlobalTransform(6, 4) = 0
        GlobalTransform(6, 5) = 0
        GlobalTransform(6, 6) = 1

        ' The transpose is stored separately, so the second product can read it row by row like
        ' the first.
        For i = 1 To 6
            For j = 1 To 6
                TransformTranspose(i, j) = GlobalTransform(j, i)
            Next j
        Next i

        For i = 1 To 6
            For j = 1 To 6
                DummyMatrix(i, j) = 0
            Next j
        Next i

        ' First half of the triple product: DummyMatrix = k * T.
        For i = 1 To 6          'Performs multiplication of SegmentStiffness and Global Transform
            For j = 1 To 6
                For k = 1 To 6
                    DummyMatrix(i, j) = DummyMatrix(i, j) + StiffnessMatrix(i, k) * GlobalTransform(k, j)
                Next k
            Next j
        Next i


        ' Zeroing is needed because the product below adds into DMatrix, and the caller's array
        ' may still hold an earlier element's values.
        For i = 1 To 6          'Empties out DMatrix cell contents
            For j = 1 To 6
                DMatrix(i, j) = 0
            Next j
        Next i

        ' DMatrix = Tᵀ * (k * T). For a vertical member (cos=0, sin=1), the local axial EA/L ends
        ' up at global (2,2), (2,5), (5,2) and (5,5).
        For i = 1 To 6          'Multiplies Transpose of GlobalTransform and Dummy Matrix together
            For j = 1 To 6
                For k = 1 To 6
                    DMatrix(i, j) = DMatrix(i, j) + TransformTranspose(i, k) * DummyMatrix(k, j)
                Next k
            Next j
        Next i

        'Transform is found by performing the following: (Transform)=(GlobalTransform)T * (StiffnessMatrix) * (GlobalTransform)
    End Sub

    ''' <summary>
    ''' Fills SSForce(1..6) with GlobalTransform times SForce, giving a global-axis vector in the
    ''' member's local axes. Both arrays must allow index 6, and SForce is only read.
    ''' </summary>
    Private Sub ForceTransform(ByVal cosSegment As Double, ByVal sinSegment As Double, ByVal SForce As Double(), ByVal SSForce As Double())
        Dim GlobalTransform(6, 6) As Double
        Dim i As Integer
        Dim j As Integer

        GlobalTransform(1, 1) = cosSegment
        GlobalTransform(1, 2) = sinSegment
        GlobalTransform(1, 3) = 0
        GlobalTransform(1, 4) = 0
        GlobalTransform(1, 5) = 0
        GlobalTransform(1, 6) = 0
        GlobalTransform(2, 1) = -sinSegment
        GlobalTransform(2, 2) = cosSegment
        GlobalTransform(2, 3) = 0
        GlobalTransform(2, 4) = 0
        GlobalTransform(2, 5) = 0
        GlobalTransform(2, 6) = 0
        GlobalTransform(3, 1) = 0
        GlobalTransform(3, 2) = 0
        GlobalTransform(3, 3) = 1
        GlobalTransform(3, 4) = 0
        GlobalTransform(3, 5) = 0
        GlobalTransform(3, 6) = 0
        GlobalTransform(4, 1) = 0
        GlobalTransform(4, 2) = 0
        GlobalTransform(4, 3) = 0
        GlobalTransform(4, 4) = cosSegment
        GlobalTransform(4, 5) = sinSegment
        GlobalTransform(4, 6) = 0
        GlobalTransform(5, 1) = 0
        GlobalTransform(5, 2) = 0
        GlobalTransform(5, 3) = 0
        GlobalTransform(5, 4) = -sinSegment
        GlobalTransform(5, 5) = cosSegment
        GlobalTransform(5, 6) = 0
        GlobalTransform(6, 1) = 0
        GlobalTransform(6, 2) = 0
        GlobalTransform(6, 3) = 0
        GlobalTransform(6, 4) = 0
        GlobalTransform(6, 5) = 0
        GlobalTransform(6, 6) = 1

        ' SSForce must be cleared first, because the loop below adds into it.
        For i = 1 To 6
            SSForce(i) = 0
        Next i

        ' For cos=0 and sin=1, SSForce(1) = SForce(2) and SSForce(2) = -SForce(1), while the
        ' rotations 3 and 6 are copied unchanged.
        For i = 1 To 6          'Multiplies GlobalTransform by Segment Force Vector
            For j = 1 To 6
                SSForce(i) = SSForce(i) + GlobalTransform(i, j) * SForce(j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Finds the displacement entries marked unknown, for a model with 3 entries per node over n
    ''' nodes. Entries exactly equal to -0.123456789 count as unknown, and every other entry is
    ''' taken as given. With all applied loads at zero, it solves K_ff d_f = -K_fp d_p.
    ''' InverseStiffnessMatrix must be the k-by-k inverse of the free rows and columns, in the order
    ''' they are scanned. The number of marked entries must not exceed k, or the index i runs past
    ''' the arrays.
    ''' </summary>
    Private Sub ModalFrameStress(ByVal n As Integer, ByVal k As Integer, ByVal StiffnessMatrix As Double(,), ByVal InverseStiffnessMatrix As Double(,), ByRef DisplacementVector As Double())
        Dim ResidualForceVector As Double()
        Dim GuessDisplacementVector As Double()
        Dim CorrectionDisplacementVector As Double()
        Dim StiffnessTimesDisplacement As Double()
        Dim i As Integer
        Dim m As Integer
        Dim j As Integer
        Dim l As Integer


        l = n

        ' The applied force vector is all zeros, so only the given displacements produce a
        ' right-hand side.
        ReDim ResidualForceVector(3 * l)
        For m = 1 To 3 * l
            ResidualForceVector(m) = 0
        Next m
        ' Given values are copied and unknowns are set to 0, so the product below sums only the
        ' contributions of the given displacements.
        ReDim GuessDisplacementVector(3 * l)
        For m = 1 To 3 * l
            If DisplacementVector(m) <> -0.123456789 Then
                GuessDisplacementVector(m) = DisplacementVector(m)
            End If
            If DisplacementVector(m) = -0.123456789 Then
                GuessDisplacementVector(m) = 0
            End If
        Next m

        ReDim StiffnessTimesDisplacement(k)

        ' Each marked row m adds one equation in scan order. For example, with 6 entries where 4
        ' to 6 are marked, row 4 gets -(K(4,1)d1 + K(4,2)d2 + K(4,3)d3).
        i = 0
        For m = 1 To 3 * l
            If DisplacementVector(m) = -0.123456789 Then
                i = i + 1
                StiffnessTimesDisplacement(i) = ResidualForceVector(m)              'definition of StiffnessTimesDisplacement vector
                For j = 1 To 3 * l
                    StiffnessTimesDisplacement(i) = StiffnessTimesDisplacement(i) - StiffnessMatrix(m, j) * GuessDisplacementVector(j)
                Next j
            End If
        Next m

        ' Multiplying by the supplied inverse solves for the unknowns, with no factoring done
        ' here.
        ReDim CorrectionDisplacementVector(k)
        For i = 1 To k
            CorrectionDisplacementVector(i) = 0
            For j = 1 To k
                CorrectionDisplacementVector(i) = CorrectionDisplacementVector(i) + InverseStiffnessMatrix(i, j) * StiffnessTimesDisplacement(j)
            Next j
        Next i

        ' The results go back into the marked positions in the same scan order that built the
        ' equations, so result i lands on the i-th marked entry.
        i = 0
        For m = 1 To 3 * l              'finalizes the displacement vector
            If DisplacementVector(m) = -0.123456789 Then
                i = i + 1
                DisplacementVector(m) = CorrectionDisplacementVector(i)
            End If
        Next m

    End Sub

    ''' <summary>
    ''' Gauss-Jordan inverse that needs no row multipliers: every nonzero entry in the pivot column
    ''' is first scaled to 1, and then rows are subtracted. The caller's Matrix array is reduced in
    ''' place and is not kept. Rows are never swapped. The result is an inverse only when each
    ''' Matrix(i,i) is nonzero once its column is reached.
    ''' </summary>
    Private Sub InverseMatrix(ByVal n As Integer, ByVal Matrix As Double(,), ByRef InvMatrix As Double(,))
        Dim a As Integer
        Dim i As Integer
        Dim j As Integer

        Dim k As Double
        Dim q As Double

        ' ReDim throws away any earlier contents. Row and column 0 are set to zero, though they
        ' are never used.
        ReDim InvMatrix(n, n)
        For i = 0 To n
            InvMatrix(i, 0) = 0
        Next i
        For j = 0 To n
            InvMatrix(0, j) = 0
        Next j

        ' Starts from the identity, so every row operation on Matrix is repeated on InvMatrix.
        For i = 1 To n
            For j = 1 To n
                If i = j Then
                    InvMatrix(i, j) = 1
                End If
                If i <> j Then
                    InvMatrix(i, j) = 0
                End If
            Next j
        Next i


        'Forward Elimination
        For i = 1 To n
            ' Row j is divided by its column-i entry. Columns before i are already zero for these
            ' rows, so Matrix is scaled only from column i, but InvMatrix is scaled across its
            ' whole row.
            For j = i To n
                If Matrix(j, i) <> 0.0 Then
                    k = Matrix(j, i)
                    For a = i To n
                        Matrix(j, a) = Matrix(j, a) / k
                    Next a
                    For a = 1 To n
                        InvMatrix(j, a) = InvMatrix(j, a) / k
                    Next a
                End If
            Next j

            ' Rows below both hold 1 in column i, so plain subtraction clears that entry. Rows
            ' with a zero there are left alone.
            For j = i + 1 To n
                If Matrix(j, i) <> 0.0 Then
                    For a = i To n
                        Matrix(j, a) = Matrix(j, a) - Matrix(i, a)
                    Next a
                    For a = 1 To n
                        InvMatrix(j, a) = InvMatrix(j, a) - InvMatrix(i, a)
                    Next a
                End If
            Next j

        Next i

        'Backward elimination
        i = n
        ' Clears the upper triangle from the last column back to column 2, subtracting q times row
        ' i. Example: [[2,1],[4,3]] reaches [[1,0.5],[0,1]] with inverse rows [0.5,0] and [-2,1].
        ' Row 1 minus 0.5 times row 2 then gives [1.5,-0.5], matching the true inverse.
        Do While i <> 1
            For j = 1 To i - 1
                If Matrix(j, i) <> 0.0 Then
                    q = Matrix(j, i)
                    For a = 1 To n
                        Matrix(j, a) = Matrix(j, a) - Matrix(i, a) * q
                        InvMatrix(j, a) = InvMatrix(j, a) - InvMatrix(i, a) * q
                    Next a
                End If
            Next j
            i = i - 1
        Loop
    End Sub

    ''' <summary>
    ''' Uses the same elimination steps as InverseMatrix, but on Object arrays, so each comparison
    ''' and arithmetic step is resolved at run time by late binding. Any element that is not numeric
    ''' fails when it is converted. The caller's Matrix and InvMatrix are both replaced in place.
    ''' </summary>
    Private Sub InverseMatrix1(ByRef n As Object, ByRef Matrix As Object(,), ByRef InvMatrix As Object(,))
        Dim a As Integer
        Dim i As Integer
        Dim j As Integer

        Dim k As Double
        Dim q As Double

        ' Converting the Object n to an array bound happens at run time. The new elements start as
        ' Nothing until the loops below fill them.
        ReDim InvMatrix(n, n)
        For i = 0 To n
            InvMatrix(i, 0) = 0
        Next i
        For j = 0 To n
            InvMatrix(0, j) = 0
        Next j

        For i = 1 To n
            For j = 1 To n
                If i = j Then
                    InvMatrix(i, j) = 1
                End If
                If i <> j Then
                    InvMatrix(i, j) = 0
                End If
            Next j
        Next i


        'Forward Elimination
        For i = 1 To n
            ' The pivot value is stored in the Double k, so each element is converted to Double
            ' before the division.
            For j = i To n
                If Matrix(j, i) <> 0 Then
                    k = Matrix(j, i)
                    For a = i To n
                        Matrix(j, a) = Matrix(j, a) / k
                    Next a
                    For a = 1 To n
                        InvMatrix(j, a) = InvMatrix(j, a) / k
                    Next a
                End If
            Next j

            For j = i + 1 To n
                If Matrix(j, i) <> 0 Then
                    For a = i To n
                        Matrix(j, a) = Matrix(j, a) - Matrix(i, a)
                    Next a
                    For a = 1 To n
                        InvMatrix(j, a) = InvMatrix(j, a) - InvMatrix(i, a)
                    Next a
                End If
            Next j

        Next i

        'Backward elimination
        i = n
        ' Same back substitution as in InverseMatrix, with the multiplier q held as a Double.
        Do While i <> 1
            For j = 1 To i - 1
                If Matrix(j, i) <> 0 Then
                    q = Matrix(j, i)
                    For a = 1 To n
                        Matrix(j, a) = Matrix(j, a) - Matrix(i, a) * q
                        InvMatrix(j, a) = InvMatrix(j, a) - InvMatrix(i, a) * q
                    Next a
                End If
            Next j
            i = i - 1
        Loop
    End Sub

End Class
