''' <summary>The numerical routines every solve rests on, called as the solves call them.</summary>
Public Class RuleTests
    Private ReadOnly host As New Host

    <Fact>
    Public Sub InverseMatrixInvertsTheExampleInItsComment()
        Dim matrix(2, 2) As Double
        matrix(1, 1) = 2 : matrix(1, 2) = 1 : matrix(2, 1) = 1 : matrix(2, 2) = 3
        Dim args As Object() = {2, matrix, Nothing}
        host.Invoke("InverseMatrix", args)
        Dim inverse = CType(args(2), Double(,))
        Near({0.6, -0.2, -0.2, 0.4}, {inverse(1, 1), inverse(1, 2), inverse(2, 1), inverse(2, 2)})
    End Sub

    ''' <summary>EI = 1000, EA = 5000, L = 2: textbook terms 12EI/L^3 = 1500, 6EI/L^2 = 1500, 4EI/L = 2000, 2EI/L = 1000, EA/L = 2500.</summary>
    <Fact>
    Public Sub FrameStiffnessGivesTextbookTermsAndTurnsWithTheMember()
        Dim k(6, 6) As Double
        host.Invoke("FrameStiffness", {1000.0, 5000.0, 2.0, 1.0, 0.0, 1.0, k})
        Near({2500.0, -2500.0, 1500.0, 1500.0, 2000.0, 1000.0, -1500.0}, {k(1, 1), k(1, 4), k(2, 2), k(2, 3), k(3, 3), k(3, 6), k(5, 2)})
        ' Standing upright (cos 0, sin 1) the axial stiffness acts along global y and the bending along x.
        host.Invoke("FrameStiffness", {1000.0, 5000.0, 2.0, 0.0, 1.0, 1.0, k})
        Near({1500.0, 2500.0, 2000.0, 0.0}, {k(1, 1), k(2, 2), k(3, 3), k(1, 2)})
        ' Type 2 carries no moment at its j end: 3EI/L^3 = 375, 3EI/L^2 = 750, 3EI/L = 1500.
        host.Invoke("FrameStiffness", {1000.0, 5000.0, 2.0, 1.0, 0.0, 2.0, k})
        Near({375.0, 750.0, 1500.0, 0.0, 0.0}, {k(2, 2), k(2, 3), k(3, 3), k(3, 6), k(6, 6)})
    End Sub

    ''' <summary>
    ''' Two unit masses on springs k = 1 in a chain: omega^2 = (3 -/+ sqrt 5) / 2. Then two unit
    ''' masses whose frequencies lie close, K = [1, -0.01; -0.01, 1.02]: omega^2 = 1.01 -/+ sqrt 0.0002.
    ''' </summary>
    <Fact>
    Public Sub EigenFindsBothModesOfTwoMassChain()
        Dim f = Modes(2.0, -1.0, 1.0)
        Assert.Equal(Math.Sqrt((3 - Math.Sqrt(5)) / 2) / (2 * Math.PI), CDbl(f.Item1(1)), 4)
        Assert.Equal(Math.Sqrt((3 + Math.Sqrt(5)) / 2) / (2 * Math.PI), CDbl(f.Item1(2)), 4)
        ' The first mode moves both masses the same way, the outer one (1 + sqrt 5) / 2 times as far.
        Assert.Equal((1 + Math.Sqrt(5)) / 2, CDbl(f.Item2(2, 1)) / CDbl(f.Item2(1, 1)), 3)

        f = Modes(1.0, -0.01, 1.02)
        Dim low = 1.01 - Math.Sqrt(0.0002), high = 1.01 + Math.Sqrt(0.0002)
        Assert.Equal(Math.Sqrt(low) / (2 * Math.PI), CDbl(f.Item1(1)), 0.0001)
        Assert.Equal(Math.Sqrt(high) / (2 * Math.PI), CDbl(f.Item1(2)), 0.0001)
        Assert.Equal((1 - low) / 0.01, CDbl(f.Item2(2, 1)) / CDbl(f.Item2(1, 1)), 0.01)
    End Sub

    ''' <summary>Frequencies and shapes of two unit masses with the stiffness [k11, k12; k12, k22].</summary>
    Private Function Modes(k11 As Double, k12 As Double, k22 As Double) As Tuple(Of Object(), Object(,))
        Dim stiffness(2, 2) As Object, mass(2, 2) As Double
        stiffness(1, 1) = k11 : stiffness(1, 2) = k12 : stiffness(2, 1) = k12 : stiffness(2, 2) = k22
        mass(1, 1) = 1.0 : mass(2, 2) = 1.0
        Dim frequency(2) As Object
        Dim args As Object() = {2, 2, stiffness, mass, frequency, Nothing}
        host.Invoke("Eigen", args)
        Return Tuple.Create(CType(args(4), Object()), CType(args(5), Object(,)))
    End Function

    ''' <summary>An undamped unit mass with omega = 2 under a unit step force: x = (1 - cos 2t) / 4.</summary>
    <Fact>
    Public Sub RungeKuttaFollowsClosedFormStepResponse()
        Dim stiffness(1, 1) As Double, damping(1, 1) As Double, mass(1, 1) As Double
        stiffness(1, 1) = 4.0
        Dim steps = 300, dt = 0.01
        Dim force(steps) As Double
        For i = 0 To steps : force(i) = 1.0 : Next
        Dim response(1, steps) As Double
        host.Invoke("RungeKutta", {1, dt, mass, damping, stiffness, New Double() {0, 1.0}, steps, force, response})
        For Each i In {50, 157, 300}
            Assert.Equal((1 - Math.Cos(2 * i * dt)) / 4, response(1, i), 5)
        Next
    End Sub

    Private Shared Sub Near(expected As Double(), actual As Double())
        For i = 0 To expected.Length - 1
            Assert.Equal(expected(i), actual(i), 6)
        Next
    End Sub
End Class
