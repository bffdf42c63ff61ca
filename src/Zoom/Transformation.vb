Namespace Zoom

    ''' <summary>
    ''' Affine transformation in space, held as the top three rows of a 4 by 4 matrix. Every call
    ''' is prepended, as System.Drawing.Drawing2D.Matrix does by default, so the last call acts
    ''' first on the point. Angles are in degrees and turn counter-clockwise (right-handed).
    ''' </summary>
    Friend Class Transformation
        Private m_Matrix(,) As Double = {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}}

        Public Sub Move(ByVal dx As Double, ByVal dy As Double)
            Move(dx, dy, 0)
        End Sub

        Public Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
            Prepend(New Double(,) {{1, 0, 0, dx}, {0, 1, 0, dy}, {0, 0, 1, dz}})
        End Sub

        Public Sub RotX(ByVal angle As Double)
            Dim c As Double = System.Math.Cos(angle * System.Math.PI / 180)
            Dim s As Double = System.Math.Sin(angle * System.Math.PI / 180)
            Prepend(New Double(,) {{1, 0, 0, 0}, {0, c, -s, 0}, {0, s, c, 0}})
        End Sub

        Public Sub RotY(ByVal angle As Double)
            Dim c As Double = System.Math.Cos(angle * System.Math.PI / 180)
            Dim s As Double = System.Math.Sin(angle * System.Math.PI / 180)
            Prepend(New Double(,) {{c, 0, s, 0}, {0, 1, 0, 0}, {-s, 0, c, 0}})
        End Sub

        Public Sub RotZ(ByVal angle As Double)
            Dim c As Double = System.Math.Cos(angle * System.Math.PI / 180)
            Dim s As Double = System.Math.Sin(angle * System.Math.PI / 180)
            Prepend(New Double(,) {{c, -s, 0, 0}, {s, c, 0, 0}, {0, 0, 1, 0}})
        End Sub

        ''' <summary>
        ''' Scales by the three factors; a factor of -1 mirrors that axis.
        ''' </summary>
        Public Sub Mirror(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double)
            Prepend(New Double(,) {{sx, 0, 0, 0}, {0, sy, 0, 0}, {0, 0, sz, 0}})
        End Sub

        ''' <summary>
        ''' Applies the whole transformation to the point in place.
        ''' </summary>
        Public Sub SetPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double)
            Dim oldX As Double = x
            Dim oldY As Double = y
            Dim oldZ As Double = z
            x = m_Matrix(0, 0) * oldX + m_Matrix(0, 1) * oldY + m_Matrix(0, 2) * oldZ + m_Matrix(0, 3)
            y = m_Matrix(1, 0) * oldX + m_Matrix(1, 1) * oldY + m_Matrix(1, 2) * oldZ + m_Matrix(1, 3)
            z = m_Matrix(2, 0) * oldX + m_Matrix(2, 1) * oldY + m_Matrix(2, 2) * oldZ + m_Matrix(2, 3)
        End Sub

        ''' <summary>
        ''' The same for a planar point (z = 0); the result goes to result.
        ''' </summary>
        Public Sub SetPoint(ByVal p As System.Drawing.PointF, ByRef result As System.Drawing.PointF)
            Dim x As Double = p.X
            Dim y As Double = p.Y
            Dim z As Double = 0
            SetPoint(x, y, z)
            result = New System.Drawing.PointF(CSng(x), CSng(y))
        End Sub

        ''' <summary>
        ''' Matrix = Matrix · op, where op's fourth row is (0, 0, 0, 1).
        ''' </summary>
        Private Sub Prepend(ByVal op(,) As Double)
            Dim r(2, 3) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 3
                    r(i, j) = m_Matrix(i, 0) * op(0, j) + m_Matrix(i, 1) * op(1, j) + m_Matrix(i, 2) * op(2, j)
                Next
                r(i, 3) += m_Matrix(i, 3)
            Next
            m_Matrix = r
        End Sub
    End Class

End Namespace
