''' <summary>
''' Solves a1·X + b1·Y = c1 and a2·X + b2·Y = c2 by Cramer's rule. A determinant of 0 (parallel
''' or coincident lines) leaves SolutionStatus unsolvable and X, Y at 0.
''' </summary>
Friend Class EquationSolver2D
    Public Enum Status
        unsolvable
        solvable
    End Enum

    Public X As Double
    Public Y As Double
    Public SolutionStatus As Status = Status.unsolvable

    Public Sub New(ByVal a1 As Double, ByVal b1 As Double, ByVal c1 As Double, ByVal a2 As Double, ByVal b2 As Double, ByVal c2 As Double)
        Dim determinant As Double = a1 * b2 - a2 * b1
        If determinant <> 0 Then
            X = (c1 * b2 - c2 * b1) / determinant
            Y = (a1 * c2 - a2 * c1) / determinant
            SolutionStatus = Status.solvable
        End If
    End Sub
End Class
