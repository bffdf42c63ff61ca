''' <summary>
''' Mutable 3D point of Doubles. The two-argument constructor sets Z to 0.
''' </summary>
<System.Serializable()>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
<System.Diagnostics.DebuggerDisplay("x = {X} y = {Y} z = {Z}")>
Public Class PointD


Private m_X As Double = 0
''' <summary>
''' Get or set the x coordinate
''' </summary>
Public Property X() As Double
    Get
        Return m_X
    End Get
    Set(ByVal value As Double)
        m_X = value
    End Set
End Property
Private m_Y As Double = 0
''' <summary>
''' Get or set the y coordinate
''' </summary>
Public Property Y() As Double
    Get
        Return m_Y
    End Get
    Set(ByVal value As Double)
        m_Y = value
    End Set
End Property
Private m_Z As Double = 0
''' <summary>
''' Get or set the z coordinate
''' </summary>
Public Property Z() As Double
    Get
        Return m_Z
    End Get
    Set(ByVal value As Double)
        m_Z = value
    End Set
End Property

''' <summary>
''' Create a point
''' </summary>
Public Sub New()
    m_x = 0.0
    m_y = 0.0
    m_z = 0.0
End Sub

''' <summary>
''' Create a point
''' </summary>
''' <param name="X">the x coordinate</param>
''' <param name="Y">the y coordinate</param>
Public Sub New(ByVal X As Double, ByVal Y As Double)
    m_X = X
    m_Y = Y
    m_Z = 0.0

End Sub

''' <summary>
''' Create a point
''' </summary>
''' <param name="X">the x coordinate</param>
''' <param name="Y">the y coordinate</param>
''' <param name="Z">the z coordinate</param>
Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
    m_X = X
    m_Y = Y
    m_Z = Z
End Sub

''' <summary>
''' Return a formatted string representing this PointD
''' </summary>
''' <returns></returns>
Public Overrides Function ToString() As String
    ' Shows two to three decimals per coordinate in the current culture.
    Return String.Format("x = {0:0.00#}; y = {1:0.00#}; z = {2:0.00#}", m_X, m_Y, m_Z)
End Function

''' <summary>
''' Return a copy of the PointD
''' </summary>
''' <returns></returns>
Public Function Clone() As PointD
    ' All fields are Doubles, so the copy shares no state with the original.
    Return DirectCast(Me.MemberwiseClone(), PointD)
End Function

End Class
